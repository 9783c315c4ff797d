/// <summary>
/// The view that an effect drag runs in.
/// </summary>
public partial class EffectDragHandler
{
	private DragContext m_context;

	/// <summary>
	/// The control the drag runs in.
	/// </summary>
	protected DragContext DiagramView
	{
		get {return m_context;}
		set {m_context = value;}
	}

	/// <summary>
	/// The diagram view the drag runs in.
	/// </summary>
	protected DiagramView2 View
	{
		get {return m_context as DiagramView2;}
	}
}
