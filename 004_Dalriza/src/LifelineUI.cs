using System.Drawing;

/// <summary>
/// The view of an environment marker at the left or right edge of the header: messages from
/// or to the outside of the diagram end at its (unpainted) lifeline.
/// </summary>
public class LifelineUI : ElementUI
{
	public LifelineUI()
	{
	}

	public override bool HasLifeline
	{
		get {return true;}
	}

	public override bool IsVisible
	{
		get {return false;}
	}

	public override Size MinimumRequiredSize()
	{
		return Size.Empty;
	}
}
