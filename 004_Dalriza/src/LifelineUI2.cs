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

	/// <summary>
	/// Shows the lifeline in its edit page.
	/// </summary>
	public override void LoadInputForm(ControlPage form, long itemType)
	{
		ElementEditorPage page = form as ElementEditorPage;
		if (page != null && Element is ObjectElement)
			page.LoadElementFields((ObjectElement)Element);
	}
}
