/*
 * Drives a drag whose data comes from outside the control, replaying screen-coordinate drag-enter,
 * drag-over and drop notifications through the DragController state machine. The drag is forwarded
 * as OnDragItemStart, OnDragItemMove and OnDragItemEnd calls. Entering puts the controller
 * straight into PerformingMouseDrag, so drag-over moves auto-scroll and reach DragMove. A
 * drop-mode request made while one is active is kept as a single pending item, which ExitDropMode
 * starts when the drag state is reset or the drag cancelled.
 */
using System.Drawing;
using System.Windows.Forms;

using Dalriza.Controller;

public class ExternalDropController : DragController
{
	bool inDropMode = false;

	IControllerItem pendingDropModeItem = null;

	public ExternalDropController(IItemDragHost client)
		: base((ControllerHost)client)
	{
	}

	/// <summary>
	/// A second request while in drop mode only replaces the pending item. Otherwise, the item is
	/// prepared with an event at the screen cursor position and started at the cursor converted to
	/// client coordinates. The state then jumps to PerformingMouseDrag without any press.
	/// </summary>
	public virtual void EnterDropMode(IControllerItem dragItem, bool asCut)
	{
		if (this.InDropMode)
		{
			this.PendingDropModeItem = dragItem;
		}
		else
		{
			this.inDropMode = true;
			this.ControllerItem = dragItem;
			ControllerMouseEvent e = new ControllerMouseEvent(MouseButtons.Left, MouseAction.Move, Cursor.Position);
			this.e().PrepareForDragItem(dragItem, ref e, asCut);
			this.e().OnDragItemStart(this.ControllerClient.GetControl().PointToClient(Cursor.Position), asCut);
			this.DragState = DragController.DragControllerState.PerformingMouseDrag;
		}
	}

	public virtual void CancelDropMode()
	{
		this.OnCancelMode();
	}

	/// <summary>
	/// Ignored: the drag item is set only by EnterDropMode and OnDragEnter.
	/// </summary>
	public override void SetCurrentControllerItem(IControllerItem dragItem)
	{
	}

	/// <summary>
	/// Unlike EnterDropMode, this always restarts the drag with the given item, with asCut false,
	/// at p converted from screen to client coordinates.
	/// </summary>
	public virtual void OnDragEnter(IControllerItem dragItem, Point p)
	{
		bool inDropMode = this.InDropMode;
		p = this.ControllerClient.GetControl().PointToClient(p);
		this.inDropMode = true;
		this.ControllerItem = dragItem;
		ControllerMouseEvent e = new ControllerMouseEvent(MouseButtons.Left, MouseAction.Move, p);
		this.e().PrepareForDragItem(dragItem, ref e, false);
		this.e().OnDragItemStart(p, false);
		this.DragState = DragController.DragControllerState.PerformingMouseDrag;
	}

	/// <summary>
	/// The synthesized move goes through OnMouseMove, so an active drag auto-scrolls and reaches
	/// OnDragItemMove with the client point.
	/// </summary>
	public virtual void OnDragOver(Point p)
	{
		p = this.ControllerClient.GetControl().PointToClient(p);
		ControllerMouseEvent moveEvent = new ControllerMouseEvent(MouseButtons.Left, MouseAction.Move, p);
		this.OnMouseMove(ref moveEvent);
	}

	/// <summary>
	/// Any pending item is discarded first, so ExitDropMode, called from the CancelDrag below, does
	/// not start it.
	/// </summary>
	public virtual void OnDragLeave()
	{
		if (this.HorizontalAutoScroll)
		{
			this.pendingDropModeItem = null;
		}
		this.CancelDrag();
		this.ControllerItem = null;
	}

	/// <summary>
	/// The drop is replayed as a left-button Up event through OnMouseUp; drop mode and the item are
	/// cleared afterwards.
	/// </summary>
	public virtual void OnDragDrop(Point p)
	{
		p = this.ControllerClient.GetControl().PointToClient(p);
		ControllerMouseEvent e = new ControllerMouseEvent(MouseButtons.Left, MouseAction.Up, p);
		this.OnMouseUp(ref e);
		this.inDropMode = false;
		this.ControllerItem = null;
	}

	/// <summary>
	/// The prior state is read before the reset, so pending items are processed only when the state
	/// was not already Ready.
	/// </summary>
	protected override void ResetDragState()
	{
		DragController.DragControllerState dragState = this.DragState;
		base.ResetDragState();
		if (dragState != DragController.DragControllerState.Ready)
		{
			this.ProcessPendingItems();
		}
	}

	/// <summary>
	/// Unhandled presses are consumed but never start a drag, so drags here begin only through
	/// EnterDropMode or OnDragEnter.
	/// </summary>
	protected override bool OnLeftMouseButtonDown(ref ControllerMouseEvent e)
	{
		if (e.Handled)
		{
			return false;
		}
		e.Handled = true;
		return false;
	}

	/// <summary>
	/// Release ends the active drag through the base handler, unless the event was already handled.
	/// </summary>
	protected override void OnLeftMouseButtonUp(ref ControllerMouseEvent e)
	{
		if (e.Handled)
		{
			return;
		}
		base.OnLeftMouseButtonUp(ref e);
		e.Handled = true;
	}

	/// <summary>
	/// Right-button presses and releases never take part in external drops.
	/// </summary>
	protected override bool OnRightMouseButtonDown(ref ControllerMouseEvent e)
	{
		return e.Handled && false;
	}

	protected override void OnRightMouseButtonUp(ref ControllerMouseEvent e)
	{
	}

	protected override bool PrepareForDrag(ref ControllerMouseEvent e, bool overrideDrag)
	{
		return this.atx is IItemDragHost && this.e().PrepareForDragItem(this.ControllerItem, ref e, overrideDrag);
	}

	protected override void NoDragPerformed()
	{
		this.e().NoDragPerformed();
	}

	/// <summary>
	/// A right-button drag is refused; otherwise, whether Control is held is passed as
	/// OnDragItemStart's second argument.
	/// </summary>
	protected override bool StartDrag(ref ControllerMouseEvent e)
	{
		if (this.RightMouseButtonDrag)
		{
			return false;
		}
		return this.e().OnDragItemStart(e.Location, (Control.ModifierKeys & Keys.Control) != Keys.None);
	}

	protected override void DragMove(ref ControllerMouseEvent e)
	{
		this.e().OnDragItemMove(e.Location, (Control.ModifierKeys & Keys.Control) != Keys.None);
	}

	protected override void EndDrag(ref ControllerMouseEvent e)
	{
		this.e().OnDragItemEnd(e.Location, (Control.ModifierKeys & Keys.Control) != Keys.None, false);
		e.Handled = true;
	}

	/// <summary>
	/// Reports cancellation with Point.Empty and the last argument true, then stops scrolling and
	/// leaves drop mode, which may start the pending item.
	/// </summary>
	protected override void CancelDrag()
	{
		base.CancelDrag();
		this.e().OnDragItemEnd(Point.Empty, false, true);
		this.StopDragScroll();
		this.ExitDropMode();
	}

	/// <summary>
	/// HorizontalAutoScroll here means a pending item exists. That item is taken, cleared and
	/// entered as a new drop mode with asCut false.
	/// </summary>
	protected virtual void ExitDropMode()
	{
		this.inDropMode = false;
		if (this.HorizontalAutoScroll)
		{
			IControllerItem dragItem = this.PendingDropModeItem;
			this.PendingDropModeItem = null;
			this.EnterDropMode(dragItem, false);
		}
	}

	protected virtual void ProcessPendingItems()
	{
		this.ExitDropMode();
	}

	protected virtual IControllerItem CurrentItem
	{
		get
		{
			return this.ControllerItem;
		}
	}

	protected virtual bool InDropMode
	{
		get
		{
			return this.inDropMode;
		}
		set
		{
			this.inDropMode = value;
		}
	}

	protected virtual IControllerItem PendingDropModeItem
	{
		get
		{
			return this.pendingDropModeItem;
		}
		set
		{
			this.pendingDropModeItem = value;
		}
	}

	/// <summary>
	/// Hides the base auto-scroll property: here it only reports whether a pending drop-mode item
	/// is queued, and it has no setter.
	/// </summary>
	protected new bool HorizontalAutoScroll
	{
		get
		{
			return this.pendingDropModeItem != null;
		}
	}
}
