/// <summary>
/// The view of an object lifeline's head.
/// </summary>
public class LifelineUI2 : LifelineElementUI
{
	public LifelineUI2()
	{
	}

	public override long ItemType
	{
		get {return 1;}
	}
}
