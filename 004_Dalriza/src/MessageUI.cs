using Dalriza.SDB;

/// <summary>
/// The view of an actor lifeline's head (its box has rounded corners).
/// </summary>
public class MessageUI : LifelineElementUI
{
	public MessageUI()
	{
	}

	protected override TextBoxStyle HeadBoxStyle
	{
		get {return TextBoxStyle.RoundedRectangle;}
	}

	public override long ItemType
	{
		get {return 2;}
	}

	/// <summary>
	/// Shows the lifeline in its edit page.
	/// </summary>
	public override void LoadInputForm(ControlPage form, long itemType)
	{
		ElementEditorPage page = form as ElementEditorPage;
		if (page != null && Element is ActorElement)
			page.LoadElementFields((ActorElement)Element);
	}
}
