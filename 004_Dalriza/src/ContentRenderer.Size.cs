using System.Drawing;

/// <summary>
/// Forgetting the size measured for the text.
/// </summary>
public partial class ContentRenderer
{
	/// <summary>
	/// Makes the next layout measure the text again.
	/// </summary>
	protected void ResetText()
	{
		m_minimumRequiredSize = new Size(-1, -1);
	}

	/// <summary>
	/// The view this text belongs to.
	/// </summary>
	public LayoutElement ParentItem
	{
		get {return Parent;}
		set {Parent = value;}
	}
}
