using System.Drawing;

/// <summary>
/// The view of a class lifeline's head; views hit-test and show data tips against it.
/// </summary>
public class DataTipContext : LifelineElementUI
{
	public DataTipContext()
	{
	}

	/// <summary>
	/// A point of the control that shows the view, in diagram units.
	/// </summary>
	public Point ConvertClientToLogical(Point point)
	{
		DiagramView2 view = Diagram as DiagramView2;
		return view == null ? point : view.ConvertClientToLogical(point);
	}

	public override long ItemType
	{
		get {return 3;}
	}

	/// <summary>
	/// Shows the lifeline in its edit page.
	/// </summary>
	public override void LoadInputForm(ControlPage form, long itemType)
	{
		ElementEditorPage page = form as ElementEditorPage;
		if (page != null && Element is ClassElement)
			page.LoadElementFields((ClassElement)Element);
	}
}
