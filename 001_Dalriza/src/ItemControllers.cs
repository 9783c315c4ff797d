/*
 * Turns raw mouse, wheel and keyboard events into item-level actions for an interactive view:
 * click and double-click detection, item dragging, tool gestures, selection with modifier keys,
 * and Tab navigation. CompositeController is the dispatcher: for each event it hit-tests the host,
 * asks it for the controllers that apply to the hovered item, hands each one that item and
 * forwards the event. The first controller whose mouse-down returns true becomes the capture
 * controller. It then sees later events before anyone else until it releases capture. The other
 * controllers use the event's Handled flag to learn that an earlier controller already consumed
 * it.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;
using Dalriza.Controller;
using Dalriza.Model.Persistence;

/// <summary>
/// Detects single and double left clicks with a state machine: Ready, then PotentialClick on the
/// first press, Clicked on release, PotentialDoubleClick on a second nearby press of the same item,
/// and back to Ready on the second release or when the system double-click time runs out.
/// </summary>
public class ItemClickController:ControllerBase
{
	#region Fields 
	/// <summary>
	/// Measures the double-click window; when it ticks after a click, the state goes back to Ready,
	/// so a later press counts as a new single click.
	/// </summary>
	private System.Windows.Forms.Timer doubleClickTimer = new System.Windows.Forms.Timer();
	#endregion
	#region Codigo
	public ItemClickController(ControllerHost host):base(host){doubleClickTimer.Tick += new System.EventHandler(this.DoubleClickTimerTickEH);}
	/// <summary>
	/// The item given here is used by the next press instead of a fresh hit test; Reset clears it
	/// again.
	/// </summary>
	public override void SetCurrentControllerItem(IControllerItem item){currentItem = item;}
	/// <summary>
	/// Returns the controller to Ready and forgets the pressed item, its handler and the pending
	/// double-click window.
	/// </summary>
	public virtual void Reset()
	{
		clickHandler = null;
		currentItem = null;
		clickedItem = null;
		StopDoubleClickTimer();
		clickState = Dalriza.Controller.ItemClickControllerState.Ready;
	}
	/// <summary>
	/// Replays a left press and release at the given point. With onlyWhenClicked true this happens
	/// only while a click is waiting in the Clicked state, so it can complete a double-click under
	/// the same distance and item rules as a real second press.
	/// </summary>
	public virtual void ReportClick(System.Drawing.Point location, bool onlyWhenClicked)
	{
		if (!onlyWhenClicked || clickState == Dalriza.Controller.ItemClickControllerState.Clicked)
		{
			ControllerMouseEvent mouseEvent = new ControllerMouseEvent(System.Windows.Forms.MouseButtons.Left, Dalriza.Controller.MouseAction.Down, location);
			this.OnLeftMouseButtonDown(ref mouseEvent);
			mouseEvent = new ControllerMouseEvent(System.Windows.Forms.MouseButtons.Left, Dalriza.Controller.MouseAction.Up, location);
			this.OnLeftMouseButtonUp(ref mouseEvent);
		}
	}
	/// <summary>
	/// Always returns false, so this controller never takes capture in CompositeController; it only
	/// records state for the release.
	/// </summary>
	protected override bool OnLeftMouseButtonDown(ref ControllerMouseEvent mouseEvent)
	{
		// A press on empty space, or on an item that is not clickable or not in a click region,
		// resets the state machine, so any half-finished double-click is dropped.
		if (currentItem == null) currentItem = atx.HitTest(mouseEvent.Location);
		bool controlPressed = 0 != (Control.ModifierKeys & Keys.Control);
		if (currentItem != null)
		{
			IClickHandler handler = currentItem as IClickHandler;
			if (currentItem.IsClickable)
			{
				// Items without an IClickHandler count as clickable over their whole area.
				if (handler == null || handler.IsClickRegion(mouseEvent.Location, controlPressed, atx))
				{
					// A second press counts as a double-click only if the item allows it, a click
					// is waiting, and this is the same item as the first press.
					if (currentItem.IsDoubleClickable && clickState == Dalriza.Controller.ItemClickControllerState.Clicked && currentItem.Matches(clickedItem))
					{
						System.Drawing.Size doubleClickSize = System.Windows.Forms.SystemInformation.DoubleClickSize;
						// Both axes must be strictly inside the system double-click rectangle.
						// With a 4x4 size and a last click at (100,100), a press at (102,103)
						// gives 2 and 3, so it is a double-click; at (105,100) the X distance of 5
						// fails and it starts a new single click.
						if (Math.Abs(mouseEvent.Location.X - lastClickLocation.X) < doubleClickSize.Width)
						{
							if (Math.Abs(mouseEvent.Location.Y - lastClickLocation.Y) < doubleClickSize.Height)
							{
								clickState = Dalriza.Controller.ItemClickControllerState.PotentialDoubleClick;
								// Stops the timer so a tick between the second press and its
								// release cannot reset the state and lose the double-click.
								StopDoubleClickTimer();
							}
							else clickState = Dalriza.Controller.ItemClickControllerState.PotentialClick;
						}
						else clickState = Dalriza.Controller.ItemClickControllerState.PotentialClick;
					}
					else
					{
						// Remembers the item and handler of the first press; the release notifies
						// this handler and not whatever is under the pointer then.
						clickHandler = handler;
						clickedItem = currentItem;
						clickState = Dalriza.Controller.ItemClickControllerState.PotentialClick;
					}
					// Both branches update the location, so the next double-click test measures
					// from the latest press.
					lastClickLocation = mouseEvent.Location;
					return false;
				}
				else
				{
					Reset();
					return false;
				}
			}
			else
			{
				Reset();
				return false;
			}
		}
		else
		{
			Reset();
			return false;
		}
	}
	protected override void OnLeftMouseButtonUp(ref ControllerMouseEvent mouseEvent)
	{
		bool controlPressed = 0 != (Control.ModifierKeys & Keys.Control);
		// Only a release that follows a recorded press does anything; a release in Ready or
		// Clicked just resets.
		if (clickState == Dalriza.Controller.ItemClickControllerState.PotentialClick)
		{
			if (clickedItem != null)
			{
				if (clickHandler != null) clickHandler.ItemClicked(mouseEvent.Location, controlPressed, atx);
				if (this.atx is IDataTipHandler)
				{
					((IDataTipHandler)this.atx).ItemClicked(clickedItem, mouseEvent.Location, controlPressed);
				}
			}
			// The double-click window starts at release, not at press, and lasts for the system
			// double-click time.
			StartDoubleClickTimer();
			clickState = Dalriza.Controller.ItemClickControllerState.Clicked;
		}
		else
		{
			if (clickState == Dalriza.Controller.ItemClickControllerState.PotentialDoubleClick)
			{
				if (clickedItem != null)
				{
					if (clickHandler != null) clickHandler.ItemDoubleClicked(mouseEvent.Location, controlPressed, atx);
					if (this.atx is IDataTipHandler)
					{
						((IDataTipHandler)this.atx).ItemDoubleClicked(clickedItem, mouseEvent.Location, controlPressed);
					}
				}
				// After a double-click the controller resets, so a third quick press begins a new
				// single click.
				Reset();
			}
			else Reset();
		}
	}
	protected virtual void StartDoubleClickTimer()
	{
		// Stopping first makes the new Interval take effect and restarts the countdown from zero.
		try
		{
			doubleClickTimer.Stop();
		}
		catch
		{
		}
		doubleClickTimer.Interval = System.Windows.Forms.SystemInformation.DoubleClickTime;
		doubleClickTimer.Start();
	}
	protected virtual void StopDoubleClickTimer()
	{
		try
		{
			doubleClickTimer.Stop();
		}
		catch
		{
		}
	}
	protected virtual void DoubleClickTimerTickEH(System.Object sender, System.EventArgs e)
	{
		Reset();
	}
	/// <summary>
	/// The base class is disposed first, then the timer; the field is set to null so it cannot be
	/// disposed twice.
	/// </summary>
	protected override void Dispose(bool disposing)
	{
		base.Dispose(disposing);
		if (disposing)
		{
			if (doubleClickTimer != null) doubleClickTimer.Dispose();
			doubleClickTimer = null;
		}
	}
	#region Properties 
	protected Dalriza.Controller.ItemClickControllerState clickState = Dalriza.Controller.ItemClickControllerState.Ready;
	protected Dalriza.Controller.ItemClickControllerState GetClickState(){return clickState;}
	protected void SetClickState(Dalriza.Controller.ItemClickControllerState value){clickState = value;}
	#endregion
	#region Instance fields 
	private System.Drawing.Point lastClickLocation;
	private IControllerItem currentItem = null;
	private IClickHandler clickHandler = null;
	private IControllerItem clickedItem = null;
	#endregion
	#endregion
}

/// <summary>
/// Starts item drags on a left press and forwards the drag steps to the host through e().
/// </summary>
public class ItemDragController:DragController
{
	#region Fields 
	/// <summary>
	/// When true, items that are both selectable and draggable are skipped on press, so only
	/// non-selectable items are dragged here.
	/// </summary>
	private bool ignoreSelectableItems = true;
	/// <summary>
	/// When true and no item was given beforehand, the controller hit-tests the press location
	/// itself.
	/// </summary>
	private bool hitTestWhenNoItem = true;
	#endregion
	#region Codigo
	public ItemDragController(IItemDragHost host, bool ignoreSelectableItems, bool hitTestWhenNoItem):base(host as ControllerHost)
	{
		this.ignoreSelectableItems = ignoreSelectableItems;
		this.hitTestWhenNoItem = hitTestWhenNoItem;
	}
	protected override bool OnLeftMouseButtonDown(ref ControllerMouseEvent mouseEvent)
	{
		// A press that an earlier controller has already marked as handled is ignored.
		if (mouseEvent.Handled) return false;
		IControllerItem item = CurrentItem;
		if (hitTestWhenNoItem && item == null)
		{
			item = atx.HitTest(mouseEvent.Location);
			SetCurrentControllerItem(item);
		}
		if (item != null && item.IsDraggable)
		{
			if (!item.IsSelectable || !ignoreSelectableItems)
			{
				return base.OnLeftMouseButtonDown(ref mouseEvent);
			}
		}
		return false;
	}
	protected override bool PrepareForDrag(ref ControllerMouseEvent mouseEvent, bool flag)
	{
		return this.e().PrepareForDragItem(CurrentItem, ref mouseEvent, flag);
	}
	protected override void NoDragPerformed()
	{
		this.e().NoDragPerformed();
	}
	protected override bool StartDrag(ref ControllerMouseEvent mouseEvent)
	{
		// The drag steps pass whether Ctrl is held at that moment; the value is read fresh on each
		// call.
		return this.e().OnDragItemStart(mouseEvent.Location, 0 != (Control.ModifierKeys & Keys.Control));
	}
	protected override void DragMove(ref ControllerMouseEvent mouseEvent)
	{
		this.e().OnDragItemMove(mouseEvent.Location, 0 != (Control.ModifierKeys & Keys.Control));
	}
	protected override void EndDrag(ref ControllerMouseEvent mouseEvent)
	{
		this.e().OnDragItemEnd(mouseEvent.Location, 0 != (Control.ModifierKeys & Keys.Control), false);
		// Marking the release as handled tells later controllers in the same dispatch that the
		// drag used it.
		mouseEvent.Handled = true;
	}
	protected override void CancelDrag()
	{
		// Cancelling has no location, so it passes Point.Empty with the cancel flag set.
		this.e().OnDragItemEnd(System.Drawing.Point.Empty, false, true);
	}
	#region Properties 
	protected virtual IControllerItem CurrentItem{get{return ControllerItem;}}
	#endregion
	#endregion
}

/// <summary>
/// Tells a tool host, through r(), about hover moves, plain clicks and drags. A press followed by a
/// release without a started drag counts as a click; only left-button drags are allowed.
/// </summary>
public class ItemToolController:DragController
{
	#region Codigo
	public ItemToolController(IToolHost host):base(host as ControllerHost){RightButtonDragAllowed = false;}
	public override void OnMouseMove(ref ControllerMouseEvent mouseEvent)
	{
		// Hover moves are reported only while no drag is pending or running.
		if (DragState == DragController.DragControllerState.Ready) this.r().ItemToolMouseMove(mouseEvent.Location);
		base.OnMouseMove(ref mouseEvent);
	}
	protected override bool OnLeftMouseButtonDown(ref ControllerMouseEvent mouseEvent)
	{
		// Cleared on each press so that the release can tell whether this gesture turned into a
		// drag.
		dragPerformed = false;
		return base.OnLeftMouseButtonDown(ref mouseEvent);
	}
	protected override void OnLeftMouseButtonUp(ref ControllerMouseEvent mouseEvent)
	{
		// The click is reported before the base class handles the release, and only when no drag
		// started since the press.
		if (!dragPerformed) this.r().ItemToolClick(mouseEvent.Location);
		base.OnLeftMouseButtonUp(ref mouseEvent);
	}
	protected override bool StartDrag(ref ControllerMouseEvent mouseEvent)
	{
		bool started = this.r().ItemToolDragStart(mouseEvent.Location, 0 != (Control.ModifierKeys & Keys.Control));
		// The flag is set only if the host accepts the drag; a refused drag still ends in a click
		// on release.
		if (started) dragPerformed = true;
		return started;
	}
	protected override void DragMove(ref ControllerMouseEvent mouseEvent)
	{
		this.r().ItemToolDragMove(mouseEvent.Location, 0 != (Control.ModifierKeys & Keys.Control));
	}
	protected override void EndDrag(ref ControllerMouseEvent mouseEvent)
	{
		this.r().ItemToolDragEnd(mouseEvent.Location, 0 != (Control.ModifierKeys & Keys.Control), false);
		mouseEvent.Handled = true;
	}
	protected override void CancelDrag()
	{
		this.r().ItemToolDragEnd(System.Drawing.Point.Empty, false, true);
	}
	#region Instance fields 
	/// <summary>
	/// True from the first accepted drag start until the next left press.
	/// </summary>
	private bool dragPerformed = false;
	#endregion
	#endregion
}

/// <summary>
/// Forwards input to the capture controller first, then to the controllers the host gives for the
/// current hit item, and keeps the capture controller between events.
/// </summary>
public class CompositeController:ControllerBase
{
	#region Fields 
	/// <summary>
	/// The item found by the last mouse hit test, or null when the pointer was over nothing.
	/// </summary>
	protected IControllerItem hoveredItem = null;
	/// <summary>
	/// The controller that took the last press and still holds capture; null when no controller
	/// does. It is cleared if it would be this object, so events are never sent back into the
	/// dispatcher.
	/// </summary>
	protected IMouseController captureController = null;
	/// <summary>
	/// Wheel delta not yet used for scrolling, so small deltas from fine wheels add up to whole
	/// notches.
	/// </summary>
	protected int verticalWheelRemainder = 0;
	/// <summary>
	/// Wheel delta not yet used for zooming, kept apart so a gesture with Ctrl does not use up
	/// scroll delta or the other way round.
	/// </summary>
	protected int zoomWheelRemainder = 0;
	#endregion
	#region Codigo
	public CompositeController(ControllerHost host):base(host){}
	public override bool OnMouseDown(ref ControllerMouseEvent mouseEvent)
	{
		bool handled = false;
		if (captureController != null)
		{
			if (captureController != this)
			{
				// The capture controller keeps capture only if it handles the new press and still
				// reports capture afterwards; otherwise capture is ended with cancel.
				handled = captureController.OnMouseDown(ref mouseEvent);
				if (!handled || !captureController.HasCapture)
				{
					this.TerminateCapture(true);
				}
				else
				{
					// If the capture controller consumed the press, the other controllers do not
					// see it; otherwise they still do.
					if (mouseEvent.Handled) return handled;
				}
			}
			else captureController = null;
		}
		bool hit = atx.PerformHitTest(ref mouseEvent);
		if (hit)
		{
			hoveredItem = atx.HitTest(mouseEvent.Location);
		}
		else hoveredItem = null;
		System.Collections.ArrayList controllers = atx.GetMouseControllers(hoveredItem, ref mouseEvent);
		// Every controller gets the press, even after one has handled it. Only the first one that
		// returns true becomes the new capture controller, and only when nothing handled the press
		// before the loop.
		foreach (IMouseController controller in controllers)
		{
			controller.SetCurrentControllerItem(hoveredItem);
			bool controllerHandled = controller.OnMouseDown(ref mouseEvent);
			if (!handled)
			{
				if (controllerHandled)
				{
					handled = true;
					captureController = controller;
				}
			}
		}
		return handled;
	}
	public override void OnMouseMove(ref ControllerMouseEvent mouseEvent)
	{
		if (captureController != null)
		{
			if (captureController != this)
			{
				// When capture was lost between events, it is ended with cancel before the move
				// goes to the normal controllers.
				if (!this.HasCapture)
				{
					this.TerminateCapture(true);
				}
				else
				{
					captureController.OnMouseMove(ref mouseEvent);
					if (mouseEvent.Handled) return;
				}
			}
			else captureController = null;
		}
		bool hit = atx.PerformHitTest(ref mouseEvent);
		if (hit)
		{
			hoveredItem = atx.HitTest(mouseEvent.Location);
		}
		else hoveredItem = null;
		System.Collections.ArrayList controllers = atx.GetMouseControllers(hoveredItem, ref mouseEvent);
		foreach (IMouseController controller in controllers)
		{
			controller.SetCurrentControllerItem(hoveredItem);
			controller.OnMouseMove(ref mouseEvent);
		}
	}
	public override void OnMouseUp(ref ControllerMouseEvent mouseEvent)
	{
		// A release always ends capture without cancel, after the capture controller has seen it.
		if (captureController != null)
		{
			if (captureController != this) captureController.OnMouseUp(ref mouseEvent);
			else captureController = null;
			this.TerminateCapture(false);
		}
		bool hit = atx.PerformHitTest(ref mouseEvent);
		if (hit)
		{
			hoveredItem = atx.HitTest(mouseEvent.Location);
		}
		else hoveredItem = null;
		// The controllers for the hovered item also get the release, and the host gets it last.
		System.Collections.ArrayList controllers = atx.GetMouseControllers(hoveredItem, ref mouseEvent);
		foreach (IMouseController controller in controllers)
		{
			controller.SetCurrentControllerItem(hoveredItem);
			controller.OnMouseUp(ref mouseEvent);
		}
		atx.OnMouseUp(ref mouseEvent);
	}
	public override void OnMouseWheel(System.Windows.Forms.MouseEventArgs e)
	{
		if (atx is IWheelHost)
		{
			// 120 units make one wheel notch; the raw notch count, including fractions, is passed
			// along with the whole steps.
			double notches = e.Delta / 120.0;
			// Holding Ctrl turns the wheel into zoom steps instead of scrolling.
			if (0 == (Control.ModifierKeys & Keys.Control))
			{
				verticalWheelRemainder += e.Delta;
				// Integer division truncates toward zero. Three deltas of 40 give 0, 0 and then 1
				// step with a remainder of 0. A delta of -200 gives -1 step and leaves -80 for the
				// next event.
				int steps = verticalWheelRemainder / 120;
				// Each whole step scrolls by the system's lines-per-notch setting.
				this.q().MouseWheelScroll(steps * System.Windows.Forms.SystemInformation.MouseWheelScrollLines, notches);
				verticalWheelRemainder -= steps * 120;
			}
			else
			{
				zoomWheelRemainder += e.Delta;
				int steps = zoomWheelRemainder / 120;
				this.q().MouseWheelZoom(steps, notches);
				zoomWheelRemainder -= steps * 120;
			}
		}
	}
	public override void OnMouseLeave(ref ControllerMouseEvent mouseEvent)
	{
		if (captureController != null)
		{
			if (captureController != this)
			{
				if (!this.HasCapture)
				{
					this.TerminateCapture(true);
				}
				else
				{
					captureController.OnMouseLeave(ref mouseEvent);
					if (mouseEvent.Handled) return;
				}
			}
			else captureController = null;
		}
		System.Collections.ArrayList controllers = atx.GetMouseControllers(null, ref mouseEvent);
		foreach (IMouseController controller in controllers)
		{
			controller.SetCurrentControllerItem(hoveredItem);
			controller.OnMouseLeave(ref mouseEvent);
		}
	}
	public override bool OnKeyDown(System.Windows.Forms.KeyEventArgs e)
	{
		bool handled = false;
		if (captureController != null)
		{
			if (captureController != this)
			{
				// For keys, a capture controller that drops capture is simply forgotten and no
				// capture cancel is run; it keeps the key only if it handled it while still
				// holding capture.
				handled = captureController.OnKeyDown(e);
				if (!captureController.HasCapture)
				{
					captureController = null;
				}
				else
				{
					if (handled || e.Handled) return handled;
				}
			}
			else captureController = null;
		}
		if (!handled && !e.Handled)
		{
			System.Collections.ArrayList controllers = atx.GetKeyboardControllers();
			// Every keyboard controller gets the key, and the result is true if any of them
			// handled it.
			foreach (IMouseController controller in controllers)
			{
				bool controllerHandled = controller.OnKeyDown(e);
				handled = handled ? true : controllerHandled;
			}
		}
		return handled;
	}
	public override bool OnKeyUp(System.Windows.Forms.KeyEventArgs e)
	{
		bool handled = false;
		if (captureController != null)
		{
			if (captureController != this)
			{
				handled = captureController.OnKeyUp(e);
				if (!captureController.HasCapture)
				{
					captureController = null;
				}
				else
				{
					if (handled || e.Handled) return handled;
				}
			}
			else captureController = null;
		}
		if (!handled && !e.Handled)
		{
			System.Collections.ArrayList controllers = atx.GetKeyboardControllers();
			foreach (IMouseController controller in controllers)
			{
				bool controllerHandled = controller.OnKeyUp(e);
				handled = handled ? true : controllerHandled;
			}
		}
		// If no controller used the Apps key, it opens the host's keyboard context menu and marks
		// the key as handled.
		if (!handled && !e.Handled && e.KeyCode == Keys.Apps && atx is IContextMenuHost)
		{
			handled = true;
			e.Handled = true;
			((IContextMenuHost)atx).ShowKeyboardContextMenu();
		}
		return handled;
	}
	public override void OnDoubleClick()
	{
	}
	/// <summary>
	/// Only the capture controller is told; it keeps its place as capture controller.
	/// </summary>
	public override void OnCancelMode()
	{
		if (captureController != null) captureController.OnCancelMode();
	}
	public override void OnLostCapture()
	{
		if (captureController != null)
		{
			captureController.OnLostCapture();
			captureController = null;
		}
		// The host control's mouse capture is released even if no controller held capture.
		atx.GetControl().Capture = false;
	}
	protected override void TerminateCapture(bool cancel)
	{
		base.TerminateCapture(cancel);
		// Clearing the field here means each TerminateCapture call in the dispatcher also ends the
		// capture link.
		captureController = null;
	}
	public override void OnClientDisposed()
	{
		if (captureController != null)
		{
			captureController.OnClientDisposed();
			captureController = null;
		}
		// All controllers the host knows about are told, not only the ones for the hovered item.
		System.Collections.ArrayList controllers = atx.GetAllControllers();
		foreach (IMouseController controller in controllers)
		{
			controller.OnClientDisposed();
		}
	}
	#region Properties 
	/// <summary>
	/// True only while a capture controller exists and still reports capture itself.
	/// </summary>
	public override bool HasCapture{get{return captureController != null && captureController.HasCapture;}}
	#endregion
	#endregion
}

/// <summary>
/// Changes the selection on left and right presses using Ctrl, Shift and an optional pivot item,
/// starts item drags and context drags through e(), and shows context menus through k().
/// </summary>
public class ItemSelectionController:DragController
{
	#region Fields 
	/// <summary>
	/// An item that was already selected when it was pressed without modifiers. It is selected
	/// alone on release, so pressing a member of a multi-selection and dragging keeps the whole
	/// selection.
	/// </summary>
	private IControllerItem pendingSelectItem = null;
	#endregion
	#region Codigo
	public ItemSelectionController(IDragHandler host, bool allowDrag, bool clearSelectionOnEmptyClick, bool multiSelect):base(host as ControllerHost)
	{
		AllowDrag = allowDrag;
		this.clearSelectionOnEmptyClick = clearSelectionOnEmptyClick;
		this.multiSelect = multiSelect;
		// In this constructor, range selection with a pivot is turned on whenever the host
		// implements IPivotHost.
		pivotEnabled = (host is IPivotHost);
	}
	public ItemSelectionController(IDragHandler host, bool allowDrag, bool clearSelectionOnEmptyClick, bool multiSelect, bool usePivot):base(host as ControllerHost)
	{
		AllowDrag = allowDrag;
		this.clearSelectionOnEmptyClick = clearSelectionOnEmptyClick;
		this.multiSelect = multiSelect;
		// Here the pivot is used only when the caller asks for it and the host supports it.
		if (usePivot) pivotEnabled = (host is IPivotHost);
		else pivotEnabled = false;
	}
	protected override bool OnLeftMouseButtonDown(ref ControllerMouseEvent mouseEvent)
	{
		if (mouseEvent.Handled) return false;
		pendingSelectItem = null;
		bool controlPressed = 0 != (Control.ModifierKeys & Keys.Control);
		bool shiftPressed = 0 != (Control.ModifierKeys & Keys.Shift);
		IControllerItem current = CurrentItem;
		IDragHandler handler = this.f();
		// The host may change the hit-test result and then map the item to another one before any
		// selection rule is applied.
		IControllerItem item = handler.SelectItemHitTest(mouseEvent.Location, current);
		item = handler.TranslateItem(item);
		// CanChangeSelection can refuse the change and, through its ref argument, also turn off
		// dragging for this press.
		bool canDrag = true, canChange = true;
		if (item != null && item.IsSelectable)
		{
			if (controlPressed)
			{
				// Ctrl on a selected item deselects it if allowed, and this press never starts a
				// drag.
				if (handler.IsItemSelected(item))
				{
					canChange = handler.CanChangeSelection(ref canDrag);
					if (canChange) handler.UnselectItem(item, false);
					canDrag = false;
				}
				else
				{
					bool selectionChecked = false;
					// An item that cannot join the current selection clears it first;
					// selectionChecked makes sure CanChangeSelection is asked at most once.
					if (!handler.IsItemSelectableWithCurrentSelection(item))
					{
						selectionChecked = true;
						canChange = handler.CanChangeSelection(ref canDrag);
						if (canChange) ControllerClient.ClearSelection();
					}
					// The item is added when there is no selection, when the maximum would not be
					// exceeded, or when multi-select is off.
					if (!handler.HasSelection || !handler.IsMaxSelectedItemsExceeded(item) || !multiSelect)
					{
						if (!selectionChecked)
						{
							selectionChecked = true;
							canChange = handler.CanChangeSelection(ref canDrag);
						}
						if (canChange)
						{
							handler.SelectItem(item, multiSelect);
							if (pivotEnabled) this.g().SetPivotItem(item);
						}
					}
				}
			}
			else if (shiftPressed && pivotEnabled)
			{
				canChange = handler.CanChangeSelection(ref canDrag);
				if (canChange)
				{
					IControllerItem pivotItem = this.g().GetPivotItem();
					this.g().SelectRange(pivotItem, item, false);
				}
			}
			else if (handler.IsItemSelected(item))
			{
				canChange = handler.CanChangeSelection(ref canDrag);
				// Selection is delayed until release so that a drag can start without collapsing
				// the selection.
				if (canChange) pendingSelectItem = item;
			}
			else
			{
				canChange = handler.CanChangeSelection(ref canDrag);
				if (canChange)
				{
					handler.SelectItem(item, shiftPressed && multiSelect);
					if (pivotEnabled) this.g().SetPivotItem(item);
				}
			}
			// Any press on a selectable item is marked as handled, so later controllers such as
			// ItemDragController do not act on it.
			mouseEvent.Handled = true;
			SetCurrentControllerItem(item);
			if (canDrag && item.IsDraggable)
			{
				return base.OnLeftMouseButtonDown(ref mouseEvent);
			}
		}
		else
		{
			// A press on nothing or on an unselectable item can clear the selection, and it never
			// starts a drag.
			if (clearSelectionOnEmptyClick)
			{
				canChange = handler.CanChangeSelection(ref canDrag);
				if (canChange) ControllerClient.ClearSelection();
			}
			return false;
		}
		return false;
	}
	protected override void OnLeftMouseButtonUp(ref ControllerMouseEvent mouseEvent)
	{
		try
		{
			// The base class runs first; if it ended a drag, EndDrag has marked the release as
			// handled and the delayed selection is skipped.
			base.OnLeftMouseButtonUp(ref mouseEvent);
			bool shiftPressed = 0 != (Control.ModifierKeys & Keys.Shift);
			if (!mouseEvent.Handled && pendingSelectItem != null)
			{
				bool canChange = true, canDrag = true;
				canChange = this.f().CanChangeSelection(ref canDrag);
				if (canChange)
				{
					// The delayed item is added to the selection only when Shift is held with
					// multi-select on and no pivot is in use; otherwise it is selected alone.
					this.f().SelectItem(pendingSelectItem, !pivotEnabled && shiftPressed != false && multiSelect);
					if (pivotEnabled) this.g().SetPivotItem(pendingSelectItem);
				}
			}
		}
		finally
		{
			// Cleared in finally so a delayed item cannot carry over to the next press, even if
			// selecting throws.
			pendingSelectItem = null;
		}
	}
	protected override bool OnRightMouseButtonDown(ref ControllerMouseEvent mouseEvent)
	{
		if (mouseEvent.Handled) return false;
		// Reset on each right press so that only a drag started by this press stops the context
		// menu.
		contextDragging = false;
		bool controlPressed = 0 != (Control.ModifierKeys & Keys.Control);
		bool shiftPressed = 0 != (Control.ModifierKeys & Keys.Shift);
		IControllerItem current = CurrentItem;
		IDragHandler handler = this.f();
		IControllerItem item = handler.SelectItemHitTest(mouseEvent.Location, current);
		item = handler.TranslateItem(item);
		bool canChange = true, canDrag = true;
		if (item != null && item.IsSelectable)
		{
			// Unlike the left button, a right press never deselects and never delays selection, so
			// the menu acts on the item under the pointer.
			if (controlPressed)
			{
				if (!handler.IsItemSelected(item))
				{
					bool selectionChecked = false;
					if (!handler.IsItemSelectableWithCurrentSelection(item))
					{
						selectionChecked = true;
						canChange = handler.CanChangeSelection(ref canDrag);
						if (canChange) ControllerClient.ClearSelection();
					}
					if (!handler.HasSelection || !handler.IsMaxSelectedItemsExceeded(item) || !multiSelect)
					{
						if (!selectionChecked)
						{
							selectionChecked = true;
							canChange = handler.CanChangeSelection(ref canDrag);
						}
						if (canChange) handler.SelectItem(item, multiSelect);
					}
				}
			}
			else if (!handler.IsItemSelected(item))
			{
				canChange = handler.CanChangeSelection(ref canDrag);
				if (canChange) handler.SelectItem(item, shiftPressed && multiSelect);
			}
			mouseEvent.Handled = true;
			SetCurrentControllerItem(item);
			if (canDrag && item.IsDraggable)
			{
				return base.OnRightMouseButtonDown(ref mouseEvent);
			}
		}
		else
		{
			if (clearSelectionOnEmptyClick)
			{
				canChange = handler.CanChangeSelection(ref canDrag);
				if (canChange) ControllerClient.ClearSelection();
			}
			return false;
		}
		return false;
	}
	protected override void OnRightMouseButtonUp(ref ControllerMouseEvent mouseEvent)
	{
		base.OnRightMouseButtonUp(ref mouseEvent);
		// The context menu appears only when the right press did not turn into a drag; a menu
		// memento is requested only from items that provide one.
		if (!contextDragging && atx is IContextMenuHost)
		{
			System.Object memento = null;
			if (ControllerItem != null && ControllerItem is IContextMenuProvider) memento = ((IContextMenuProvider)ControllerItem).GetContextMenuMemento(mouseEvent.Location, atx);
			this.k().ShowContextMenu(mouseEvent.Location, ControllerItem, memento);
		}
	}
	protected override bool PrepareForDrag(ref ControllerMouseEvent mouseEvent, bool flag)
	{
		// Without an IItemDragHost host, the base class is told that no drag is ready.
		return atx is IItemDragHost && this.e().PrepareForDragItem(ControllerItem, ref mouseEvent, flag);
	}
	protected override void NoDragPerformed()
	{
		this.e().NoDragPerformed();
	}
	protected override bool StartDrag(ref ControllerMouseEvent mouseEvent)
	{
		// Once a drag starts, the delayed selection is dropped so the release does not reduce the
		// selection to one item.
		pendingSelectItem = null;
		if (RightMouseButtonDrag)
		{
			contextDragging = true;
		}
		return this.e().OnDragItemStart(mouseEvent.Location, 0 != (Control.ModifierKeys & Keys.Control));
	}
	protected override void DragMove(ref ControllerMouseEvent mouseEvent)
	{
		this.e().OnDragItemMove(mouseEvent.Location, 0 != (Control.ModifierKeys & Keys.Control));
	}
	protected override void EndDrag(ref ControllerMouseEvent mouseEvent)
	{
		// A right-button drag ends as a context drag on IContextMenuHost hosts; every other drag
		// ends as a normal item drag.
		if (contextDragging && atx is IContextMenuHost)
		{
			this.k().ContextDragEnd(mouseEvent.Location, 0 != (Control.ModifierKeys & Keys.Control));
		}
		else this.e().OnDragItemEnd(mouseEvent.Location, 0 != (Control.ModifierKeys & Keys.Control), false);
		mouseEvent.Handled = true;
	}
	protected override void CancelDrag()
	{
		this.e().OnDragItemEnd(System.Drawing.Point.Empty, false, true);
	}
	#region Properties 
	public new bool HorizontalAutoScroll{get{return clearSelectionOnEmptyClick;}set{clearSelectionOnEmptyClick = value;}}
	public new bool VerticalAutoScroll{get{return multiSelect;}set{multiSelect = value;}}
	public new bool IsHorizontalTimerRunning() {return pivotEnabled;}
	/// <summary>
	/// Lets the pivot be turned on or off after construction without checking whether the host
	/// supports it.
	/// </summary>
	public void SetPivotEnabled(bool value){pivotEnabled = value;}
	protected virtual IControllerItem CurrentItem{get{return ControllerItem;}}
	#endregion
	#region Instance fields 
	private bool clearSelectionOnEmptyClick = true;
	private bool multiSelect = true;
	private bool pivotEnabled = true;
	/// <summary>
	/// True while the current right-button gesture is a drag, so its release shows no context menu.
	/// </summary>
	private bool contextDragging = false;
	#endregion
	#endregion
}

/// <summary>
/// Moves the selection with Tab and Shift+Tab through the tab order that m() provides.
/// </summary>
public class TabNavigationController:ControllerBase
{
	#region Codigo
	public TabNavigationController(ITabHost host, bool activateTabItem):base((ControllerHost)host){this.activateTabItem = activateTabItem;}
	public override bool OnKeyDown(System.Windows.Forms.KeyEventArgs e)
	{
		// Keys already handled are ignored; any key other than Tab, or Tab with Ctrl, returns
		// false.
		if (e.Handled) return false;
		bool handled = false;
		if (e.KeyCode == Keys.Tab && !e.Control)
		{
			// Tab is marked as handled even if no next item exists, so focus does not leave the
			// control.
			e.Handled = true;
			handled = true;
			System.Collections.ArrayList selectedItems = this.m().GetSelectedItems();
			IControllerItem item = null;
			// Only the first selected item is used as the start; with no selection it starts from
			// null.
			if (selectedItems.Count > 0) item = (IControllerItem)selectedItems[0];
			if (e.Shift) item = this.m().GetPreviousTabItem(item);
			else item = this.m().GetNextTabItem(item);
			if (item != null)
			{
				this.m().SelectItem(item, false);
				if (this.GetScrollTabIntoView())
				{
					this.m().ScrollTabItemIntoView(item);
				}
				// Selects the new item alone, scrolls to it if enabled, and then reports it,
				// passing the activate setting.
				this.m().TabItemSelected(item, activateTabItem);
			}
			else atx.ClearSelection();
		}
		return handled;
	}
	#region Properties 
	public bool GetActivateTabItem() {return activateTabItem;}
	public void SetActivateTabItem(bool value){activateTabItem = value;}
	public bool GetScrollTabIntoView() {return scrollTabIntoView;}
	public void SetScrollTabIntoView(bool value){scrollTabIntoView = value;}
	#endregion
	#region Instance fields 
	private bool activateTabItem = false;
	/// <summary>
	/// Scrolling the newly selected tab item into view is on by default.
	/// </summary>
	private bool scrollTabIntoView = true;
	#endregion
	#endregion
}

