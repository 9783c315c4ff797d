/*
 * Lets the user resize a diagram element by dragging one of its handles. The handle's BoxConnector
 * value picks the cursor shown in StartDrag and decides, in ProcessDragOffset, which of
 * ResizeWidth and ResizeHeight run and whether the offset is negated. Both resize methods rebuild
 * the size from the dimensions captured at construction, scale it through the viewer and push it
 * into the ContentLayout. After each step the element is marked dirty and the diagram raises an
 * update event so the view redraws.
 */
using System.Drawing;
using System.Windows.Forms;
using Dalriza.SDB.Diagram;
using Dalriza.SDB;

public class BoxResizer : DraggableItem
{
	private DiagramView2 m_viewer = null;
	private Element2 m_elem = null;
	private ContentLayout m_layout = null;
	/// <summary>
	/// Size of the element when the drag began; it is never changed, so each drag offset is applied
	/// to this size rather than to the result of the previous step.
	/// </summary>
	private Size m_dims;

	private BoxConnector m_hTerm;

	public BoxResizer(DiagramView2 viewer, Element2 elem, ContentLayout layout, Size dims, BoxConnector hTerm)
	{
		m_viewer = viewer;
		m_elem = elem;
		m_layout = layout;
		m_dims = dims;
		m_hTerm = hTerm;
	}

	#region Drag Handling
	public override bool StartDrag(Point p, bool fControlKey)
	{
		SetResizeCursor(m_hTerm);
		return base.StartDrag (p, fControlKey);
	}
	public override void Draw(Graphics palette)
	{
	}
	/// <summary>
	/// Any connector value not listed falls back to the default arrow cursor.
	/// </summary>
	protected void SetResizeCursor(BoxConnector hTerm)
	{
		switch(hTerm)
		{
			case BoxConnector.East:
			case BoxConnector.West:
				Cursor.Current = Cursors.SizeWE;
				break;
			case BoxConnector.North:
			case BoxConnector.South:
				Cursor.Current = Cursors.SizeNS;
				break;
			case BoxConnector.NorthEast:
			case BoxConnector.SouthWest:
				Cursor.Current = Cursors.SizeNESW;
				break;
			case BoxConnector.NorthWest:
			case BoxConnector.SouthEast:
				Cursor.Current = Cursors.SizeNWSE;
				break;
			default:
				Cursor.Current = Cursors.Default;
				break;
		}
	}
	protected override Point ClientToLogical(Point p)
	{
		return m_viewer.ConvertClientToLogical(p);
	}
	/// <summary>
	/// West and north handles negate the offset, so moving them outward (negative X or Y) still
	/// grows the box. For example, dragging the West handle 10 pixels left gives X = -10 and calls
	/// ResizeWidth(10).
	/// </summary>
	protected override void ProcessDragOffset(Point ptOffset, bool fComplete)
	{
		switch (m_hTerm)
		{
				
			case BoxConnector.NorthWest:
				ResizeWidth(-ptOffset.X);
				ResizeHeight(-ptOffset.Y);
				break;
			case BoxConnector.North:
				ResizeHeight(-ptOffset.Y);
				break;
			case BoxConnector.NorthEast:
				ResizeWidth(ptOffset.X);
				ResizeHeight(-ptOffset.Y);
				break;
			case BoxConnector.East:
				ResizeWidth(ptOffset.X);
				break;
			case BoxConnector.SouthEast:
				ResizeWidth(ptOffset.X);
				ResizeHeight(ptOffset.Y);
				break;
			case BoxConnector.South:
				ResizeHeight(ptOffset.Y);
				break;
			case BoxConnector.SouthWest:
				ResizeWidth(-ptOffset.X);
				ResizeHeight(ptOffset.Y);
				break;
			case BoxConnector.West:
				ResizeWidth(-ptOffset.X);
				break;
		}
		// The dirty mark and update event are raised even when the handle matched no case, so a
		// redraw still happens.
		m_elem.SetDirty(ModelUpdateEventType.ContentChange);
		m_viewer.Diagram.GenerateUpdateEvent();
	}
	protected override void CompleteDragOffset(Point ptOffset, bool fControlKey)
	{
		ProcessDragOffset(ptOffset,fControlKey);
	}
	#endregion

	/// <summary>
	/// The width changes by twice the offset, so the box grows on both sides. For example, an
	/// original width of 100 dragged 10 to the east gives 100 + 2*10 = 120 before DU scaling.
	/// </summary>
	protected void ResizeWidth(int iOffset)
	{
		m_layout.SetRelativeLeft();
		m_layout.SetRelativeRight();
		Size szOriginal = new Size(m_dims.Width,m_dims.Height);
		int iLogicalWidth = szOriginal.Width + 2 * iOffset;
		Colour iUnit = m_viewer.PerformDUScaling(iLogicalWidth, false);
		m_layout.SetWidth(iUnit);
		m_layout.SetRelativeWidth(iUnit);
	}
	/// <summary>
	/// Works the same way as ResizeWidth on the vertical axis: original height 80 with a south
	/// offset of 5 becomes 90 before scaling.
	/// </summary>
	protected void ResizeHeight(int iOffset)
	{
		m_layout.SetRelativeTop();
		m_layout.SetRelativeBottom();
		Size szOriginal = new Size(m_dims.Width,m_dims.Height);
		int iLogicalWidth = szOriginal.Height + 2 * iOffset;
		Colour iUnit = m_viewer.PerformDUScaling(iLogicalWidth, false);
		m_layout.SetHeight(iUnit);
		m_layout.SetRelativeHeight(iUnit);
	}
}
