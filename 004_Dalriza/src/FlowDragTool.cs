/*
 * Drag tool that moves the selected flow items of a diagram view to a drop target. PrepareForDrag
 * must succeed first: it records the items and the grabbed element, and EndDrag and
 * IsBodyElementDrag both read them. EndDrag hides the drop guide. Unless the drag was cancelled,
 * it then asks the view for a target and drops the items there only when the view reports that
 * target valid.
 */
using System.Collections;
using System.Drawing;

/// <summary>
/// Drag tool that moves selected elements within the diagram flow.
/// </summary>
public class FlowDragTool : EffectDragHandler
{
	private ArrayList m_drag_items;
	private DiagramElementUI m_drag_source;
	private DropTarget m_drop_location;
	private DropTarget m_previous_drop_location;
	private bool m_show_drop_guide;

	public FlowDragTool(DragContext context) : base(context, true)
	{
		m_drag_items = new ArrayList();
		m_drag_source = null;
		m_drop_location = DropTarget.None;
		m_previous_drop_location = DropTarget.None;
		m_show_drop_guide = false;
	}

	public virtual bool PrepareForDrag(SelectionHistory selection, DiagramElementUI target)
	{
		// Only items from the same region as the grabbed element are taken: header items for a
		// header grab, body items otherwise.
		bool headerDrag = target.IsHeaderElementUI;
		m_drag_items.Clear();

		foreach (DiagramElementUI ui in selection.Items)
		{
			if (ui.IsFlowDragItem)
			{
				if (ui.IsHeaderElementUI && headerDrag)
					m_drag_items.Add(ui);
				else if (ui.IsBodyElementUI && !headerDrag)
					m_drag_items.Add(ui);
			}
		}

		// An empty pick leaves m_drag_source unchanged and tells the caller not to start the drag.
		if (m_drag_items.Count == 0)
			return false;

		m_drag_source = target;
		return true;
	}

	public override void EndDrag(Point pt, bool copy, bool cancelled)
	{
		base.EndDrag(pt, copy, cancelled);
		m_show_drop_guide = false;
		View.HideDropGuide();

		if (!cancelled)
		{
			bool valid;
			m_drop_location = View.FindDropTarget(pt, m_drag_source, m_drag_items, out valid);
			if (valid)
				View.DropElements(m_drop_location, m_drag_source, m_drag_items, copy);
		}
	}

	public override DropTarget DropLocation
	{
		get {return m_drop_location;}
	}

	public override bool ShowFlowDropGuide
	{
		get {return m_show_drop_guide;}
	}

	public override bool IsBodyElementDrag
	{
		get {return m_drag_source.IsBodyElementUI;}
	}
}
