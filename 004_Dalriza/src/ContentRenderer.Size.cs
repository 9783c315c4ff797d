using System.Drawing;
using Dalriza.SDB;

/// <summary>
/// Forgetting the size measured for the text, and placing the text's box.
/// </summary>
public partial class ContentRenderer
{
	private HAlign m_alignment = HAlign.Default;

	/// <summary>
	/// Makes the next layout measure the text again.
	/// </summary>
	public void ResetText()
	{
		m_minimumRequiredSize = new Size(-1, -1);
	}

	/// <summary>
	/// Places the text at the area it is given (its view's place).
	/// </summary>
	public override void SetClippingRectangle(Rectangle clip)
	{
		base.SetClippingRectangle(clip);
		if (!clip.IsEmpty)
			SetSize(new Rectangle(clip.Location, this.Rectangle.Size));
	}

	public void SetBounds(Rectangle bounds)
	{
		SetSize(bounds);
		PositionElements();
	}

	public void SetRectangle(Rectangle bounds)
	{
		SetBounds(bounds);
	}

	/// <summary>
	/// Whether the text has a format label (a text of its own is shown).
	/// </summary>
	public bool HasFormatLabel
	{
		get {return m_text != null && m_text.Length > 0;}
	}

	/// <summary>
	/// How the text aligns in a table cell.
	/// </summary>
	public HAlign Alignment
	{
		get {return m_alignment;}
		set {m_alignment = value;}
	}
}
