/*
 * Turns mouse and key input into a drag state machine that subclasses fill in through virtual
 * hooks. A press records MouseDownPoint and, if AllowDrag, IsPotentialDrag and PrepareForDrag
 * agree, captures the mouse and enters PotentialMouseDrag. Moving past SystemInformation.DragSize
 * calls StartDrag, and later moves call CheckForAutoScrolling and then DragMove. When atx is an
 * IClipboardHandler and DoesDragNeedScrollHorizontal or DoesDragNeedScrollVertical reports that a
 * point needs scrolling, one WinForms timer per axis scrolls a step each tick, with a shorter
 * interval for a larger reported distance. Button release, cancel mode and lost capture stop those
 * timers and return the state to Ready.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

using Dalriza.Controller;

public class DragController : ControllerBase
{
	/// <summary>
	/// Inverts GetIntervalForDistance: divides the timer interval in milliseconds by 9.95, counts
	/// down from 99 and clamps at 0. An interval of 497 gives 497 / 9.95 = 49.9, truncated to 49,
	/// so 100 - 49 - 1 = 50; an interval of 9 gives 99, the largest step; 995 gives 0.
	/// </summary>
	public static int GetDistanceForInterval(int interval)
	{
		double x = 995.0;
		x /= 100.0;
		int num = 100 - (int)((double)interval / x) - 1;
		return Math.Max(num, 0);
	}

	/// <summary>
	/// Maps a scroll distance of 0 to 99 onto a timer interval, with larger distances giving
	/// shorter intervals. Distance is flipped to 99 - distance (floored at 0), plus one, scaled by
	/// 9.95 and truncated. Distance 0 gives 100 * 9.95 = 995 ms, 50 gives 497 ms, and anything at
	/// or above 99 gives the minimum of 9 ms; a negative distance yields more than 995 ms.
	/// </summary>
	public static int GetIntervalForDistance(int distance)
	{
		distance = Math.Max(99 - distance, 0);
		double x = 995.0;
		x /= 100.0;
		return (int)((double)(distance + 1) * x);
	}

	/// <summary>
	/// Returns how far position lies from edge as a percentage of range, capped at 100. For
	/// example, position 30, edge 10 and range 80 give 100 * 20 / 80 = 25. Integer division
	/// truncates, and a range of 0 throws DivideByZeroException.
	/// </summary>
	public static int GetDistancePercent(int position, int edge, int range)
	{
		int num = Math.Abs(position - edge);
		return Math.Min(100 * num / range, 100);
	}

	/// <summary>
	/// Drags start enabled for both buttons; subclasses may clear AllowDrag or
	/// RightButtonDragAllowed.
	/// </summary>
	public DragController(ControllerHost host)
		: base(host)
	{
		this.AllowDrag = true;
		this.RightButtonDragAllowedFlag = true;
	}

	/// <summary>
	/// Item the drag acts on, set through SetCurrentControllerItem. It is passed to the scroll
	/// calls and checked as a cA for cancel and right-button permissions.
	/// </summary>
	protected IControllerItem ControllerItem;

	protected bool AllowDrag;

	protected bool RightButtonDragAllowedFlag;

	/// <summary>
	/// Backing field for DragState; only the key handlers read it directly.
	/// </summary>
	protected DragController.DragControllerState CurrentDragState;

	/// <summary>
	/// Client point of the press. ShouldStartDrag measures movement from it, and StartDrag receives
	/// it as the drag origin.
	/// </summary>
	protected Point MouseDownPoint;

	protected System.Windows.Forms.Timer HorizontalTimer;

	/// <summary>
	/// Direction last reported by DoesDragNeedScrollHorizontal, reused on every timer tick.
	/// </summary>
	protected bool HorizontalScrollForward;

	protected System.Windows.Forms.Timer VerticalTimer;

	protected bool VerticalScrollForward;

	/// <summary>
	/// When true, the next OnMouseMove is swallowed and the flag cleared.
	/// </summary>
	protected bool SuppressNextMouseMove;

	/// <summary>
	/// Latest requested vertical interval. The tick handler moves the timer to it after scrolling,
	/// so without auto-scroll a speed change takes effect one tick late.
	/// </summary>
	protected int VerticalInterval;

	protected int HorizontalInterval;

	/// <summary>
	/// When set, a shorter requested interval restarts a running timer at once instead of waiting
	/// for the next tick.
	/// </summary>
	protected bool HorizontalAutoScrollFlag = false;

	protected bool VerticalAutoScrollFlag = false;

	/// <summary>
	/// Records whether the current press came from the right button; it is read through
	/// RightMouseButtonDrag.
	/// </summary>
	protected bool RightButtonPressed = false;

	public override bool OnKeyDown(KeyEventArgs e)
	{
		// During a drag, the key first goes to DragKeyDown or ItemToolDragKeyDown, chosen by
		// whether atx is an IItemDragHost or an IToolHost. If that marks it handled, this returns
		// false and does nothing more.
		DragController.DragControllerState dragControllerState = this.CurrentDragState;
		if (dragControllerState == DragController.DragControllerState.PerformingMouseDrag)
		{
			if (this.atx is IItemDragHost)
			{
				this.e().DragKeyDown(e);
			}
			else if (this.atx is IToolHost)
			{
				this.r().ItemToolDragKeyDown(e);
			}
		}
		if (e.Handled)
		{
			return false;
		}
		bool result = false;
		// Escape during a potential or active drag is consumed even when the item refuses
		// cancellation. Only a ControllerItem that is not a cA, or a cA with IsDragCancellable
		// true, gets CancelDrag followed by the reset to Ready.
		if (e.KeyCode == Keys.Escape)
		{
			switch (this.CurrentDragState)
			{
			case DragController.DragControllerState.PotentialMouseDrag:
			case DragController.DragControllerState.PerformingMouseDrag:
			{
				result = true;
				e.Handled = true;
				cA cancellableItem = this.ControllerItem as cA;
				if (cancellableItem == null || cancellableItem.IsDragCancellable)
				{
					this.CancelDrag();
					this.ResetDragState();
				}
				break;
			}
			}
		}
		return result;
	}

	public override bool OnKeyUp(KeyEventArgs e)
	{
		// Key-up is forwarded only during an active drag and is never reported as handled.
		DragController.DragControllerState dragControllerState = this.CurrentDragState;
		if (dragControllerState == DragController.DragControllerState.PerformingMouseDrag)
		{
			if (this.atx is IItemDragHost)
			{
				this.e().DragKeyUp(e);
			}
			else if (this.atx is IToolHost)
			{
				this.r().ItemToolDragKeyUp(e);
			}
		}
		return false;
	}

	public override void OnMouseMove(ref ControllerMouseEvent e)
	{
		// While the mouse is captured, every move is claimed for this controller, even one
		// suppressed below.
		if (this.HasCapture)
		{
			e.Handled = true;
			e.Captured = true;
		}
		if (this.SuppressNextMouseMove)
		{
			this.SuppressNextMouseMove = false;
			return;
		}
		// Ready and MouseButtonDown leave the move to the base class, and a potential drag becomes
		// real once the pointer leaves the drag rectangle. An active drag auto-scrolls first, so
		// DragMove sees the location after AdjustDragScrollPoint.
		switch (this.DragState)
		{
		case DragController.DragControllerState.Ready:
		case DragController.DragControllerState.MouseButtonDown:
			base.OnMouseMove(ref e);
			break;
		case DragController.DragControllerState.PotentialMouseDrag:
			if (this.ShouldStartDrag(e.Location))
			{
				// StartDrag is given the press point rather than the current one, so the drag
				// starts where the button went down; AdjustDragScrollPoint is applied to it when
				// atx is an IClipboardHandler.
				ControllerMouseEvent dragEvent = e;
				dragEvent.Location = this.MouseDownPoint;
				if (this.atx is IClipboardHandler)
				{
					dragEvent.Location = this.l().AdjustDragScrollPoint(this.ControllerItem, dragEvent.Location);
				}
				bool flag = this.StartDrag(ref dragEvent);
				if (flag)
				{
					this.DragState = DragController.DragControllerState.PerformingMouseDrag;
				}
				else
				{
					// A refused start parks in MouseButtonDown, so further moves go to the base
					// class and StartDrag is not tried again before release.
					this.DragState = DragController.DragControllerState.MouseButtonDown;
					this.NoDragPerformed();
				}
			}
			break;
		case DragController.DragControllerState.PerformingMouseDrag:
			this.CheckForAutoScrolling(ref e);
			this.DragMove(ref e);
			break;
		}
	}

	public override void SetCurrentControllerItem(IControllerItem dragItem)
	{
		this.ControllerItem = dragItem;
	}

	public override void OnCancelMode()
	{
		// Cancel mode and lost capture both end a pending press with NoDragPerformed and an active
		// drag with CancelDrag, then stop the timers and return to Ready.
		switch (this.DragState)
		{
		case DragController.DragControllerState.PotentialMouseDrag:
			this.NoDragPerformed();
			break;
		case DragController.DragControllerState.PerformingMouseDrag:
			this.CancelDrag();
			break;
		}
		this.StopDragScroll();
		this.ResetDragState();
	}

	public override void OnLostCapture()
	{
		switch (this.DragState)
		{
		case DragController.DragControllerState.PotentialMouseDrag:
			this.NoDragPerformed();
			break;
		case DragController.DragControllerState.PerformingMouseDrag:
			this.CancelDrag();
			break;
		}
		this.StopDragScroll();
		this.ResetDragState();
	}

	/// <summary>
	/// Timers are disposed and nulled, so a later SetHorizontalScrollTimer or
	/// SetVerticalScrollTimer creates fresh ones.
	/// </summary>
	public override void OnClientDisposed()
	{
		if (this.HorizontalTimer != null)
		{
			this.HorizontalTimer.Dispose();
			this.HorizontalTimer = null;
		}
		if (this.VerticalTimer != null)
		{
			this.VerticalTimer.Dispose();
			this.VerticalTimer = null;
		}
	}

	protected virtual void ResetDragState()
	{
		this.DragState = DragController.DragControllerState.Ready;
	}

	protected virtual void StopDragScroll()
	{
		this.KillHorizontalScrollTimer();
		this.KillVerticalScrollTimer();
	}

	/// <summary>
	/// Default hooks: every press is a potential drag, preparation always succeeds, StartDrag
	/// always accepts, and the remaining hooks do nothing. Subclasses override them to supply the
	/// drag behaviour.
	/// </summary>
	protected virtual bool IsPotentialDrag(ref ControllerMouseEvent e)
	{
		return true;
	}

	protected virtual bool PrepareForDrag(ref ControllerMouseEvent e, bool overrideDrag)
	{
		return true;
	}

	protected virtual void NoDragPerformed()
	{
	}

	protected virtual bool StartDrag(ref ControllerMouseEvent e)
	{
		return true;
	}

	protected virtual void DragMove(ref ControllerMouseEvent e)
	{
	}

	protected virtual void EndDrag(ref ControllerMouseEvent e)
	{
	}

	protected virtual void CancelDrag()
	{
	}

	/// <summary>
	/// For each axis, DoesDragNeedScroll reports a distance and a direction, and the distance picks
	/// the timer interval. When the timer is created, started or sped up, one step is scrolled
	/// immediately instead of waiting for the first tick. An axis that no longer needs scrolling
	/// has its timer stopped, and any exception stops both timers.
	/// </summary>
	protected virtual void CheckForAutoScrolling(ref ControllerMouseEvent e)
	{
		if (this.atx is IClipboardHandler)
		{
			try
			{
				int interval;
				bool flag;
				if (this.l().DoesDragNeedScrollHorizontal(this.ControllerItem, e.Location, out interval, out flag))
				{
					if (this.SetHorizontalScrollTimer(DragController.GetIntervalForDistance(interval)))
					{
						this.l().DoDragScrollHorizontal(interval, flag);
					}
					this.HorizontalScrollForward = flag;
				}
				else
				{
					this.KillHorizontalScrollTimer();
				}
				int interval2;
				bool flag2;
				if (this.l().DoesDragNeedScrollVertical(this.ControllerItem, e.Location, out interval2, out flag2))
				{
					if (this.SetVerticalScrollTimer(DragController.GetIntervalForDistance(interval2)))
					{
						this.l().DoDragScrollVertical(interval2, flag2);
					}
					this.VerticalScrollForward = flag2;
				}
				else
				{
					this.KillVerticalScrollTimer();
				}
				// The location is rewritten after scrolling, so the DragMove that follows receives
				// the point adjusted by AdjustDragScrollPoint.
				e.Location = this.l().AdjustDragScrollPoint(this.ControllerItem, e.Location);
			}
			catch (Exception)
			{
				this.KillHorizontalScrollTimer();
				this.KillVerticalScrollTimer();
			}
		}
	}

	protected override bool OnLeftMouseButtonDown(ref ControllerMouseEvent e)
	{
		// Clears the right-button marker, so a left press after a right-button drag is not treated
		// as right-button.
		this.RightButtonPressed = false;
		return this.MouseButtonDownHandler(ref e);
	}

	/// <summary>
	/// The press point is recorded even when no drag is prepared. PrepareForDrag is told whether
	/// Control is held. On success, the mouse is captured so moves and the release keep arriving
	/// outside the control, and the event is marked handled and captured.
	/// </summary>
	protected virtual bool MouseButtonDownHandler(ref ControllerMouseEvent e)
	{
		this.MouseDownPoint = e.Location;
		bool result = false;
		if (this.AllowDrag && this.IsPotentialDrag(ref e))
		{
			bool flag = this.PrepareForDrag(ref e, (Control.ModifierKeys & Keys.Control) != Keys.None);
			if (flag)
			{
				this.DragState = DragController.DragControllerState.PotentialMouseDrag;
				this.atx.GetControl().Capture = true;
				result = true;
				e.Handled = true;
				e.Captured = true;
			}
		}
		return result;
	}

	protected override void OnLeftMouseButtonUp(ref ControllerMouseEvent e)
	{
		this.MouseButtonUpHandler(ref e);
	}

	/// <summary>
	/// Shared by both buttons. A press that never moved past the threshold reports NoDragPerformed,
	/// and an active drag ends at the adjusted release point. In every state, capture is released,
	/// the timers stopped and the state reset to Ready.
	/// </summary>
	protected virtual void MouseButtonUpHandler(ref ControllerMouseEvent e)
	{
		switch (this.DragState)
		{
		case DragController.DragControllerState.PotentialMouseDrag:
			this.NoDragPerformed();
			break;
		case DragController.DragControllerState.PerformingMouseDrag:
			if (this.atx is IClipboardHandler)
			{
				e.Location = this.l().AdjustDragScrollPoint(this.ControllerItem, e.Location);
			}
			this.EndDrag(ref e);
			break;
		}
		this.atx.GetControl().Capture = false;
		this.StopDragScroll();
		this.ResetDragState();
	}

	protected override bool OnRightMouseButtonDown(ref ControllerMouseEvent e)
	{
		// A right press enters the same drag flow only when RightButtonDragAllowed is set and the
		// item is either not a cA or a cA with IsRightButtonDraggable; otherwise it returns false.
		cA draggableItem = this.ControllerItem as cA;
		if (this.RightButtonDragAllowed)
		{
			if (draggableItem == null || draggableItem.IsRightButtonDraggable)
			{
				this.RightButtonPressed = true;
				return this.MouseButtonDownHandler(ref e);
			}
		}
		return false;
	}

	protected override void OnRightMouseButtonUp(ref ControllerMouseEvent e)
	{
		this.MouseButtonUpHandler(ref e);
	}

	/// <summary>
	/// A drag begins only after the pointer moves strictly more than the system drag rectangle from
	/// MouseDownPoint on either axis.
	/// </summary>
	protected virtual bool ShouldStartDrag(Point p)
	{
		Size dragSize = SystemInformation.DragSize;
		return Math.Abs(p.X - this.MouseDownPoint.X) > dragSize.Width || Math.Abs(p.Y - this.MouseDownPoint.Y) > dragSize.Height;
	}

	/// <summary>
	/// Creates the timer on first use and starts it when idle; with VerticalAutoScrollFlag set, a
	/// running timer is restarted at once at a shorter interval. The requested interval is always
	/// stored in VerticalInterval for the tick handler. Returns true when the timer was created,
	/// started or sped up, which tells CheckForAutoScrolling to scroll one step now.
	/// </summary>
	protected virtual bool SetVerticalScrollTimer(int interval)
	{
		bool result = false;
		if (this.VerticalTimer == null)
		{
			result = true;
			this.VerticalTimer = new System.Windows.Forms.Timer();
			this.VerticalTimer.Tick += new EventHandler(this.VerticalScrollTimerTickHandler);
		}
		if (!this.VerticalTimer.Enabled)
		{
			this.VerticalTimer.Interval = interval;
			this.VerticalTimer.Start();
			result = true;
		}
		if (this.VerticalAutoScrollFlag)
		{
			if (this.VerticalTimer.Interval > interval)
			{
				try
				{
					this.VerticalTimer.Stop();
				}
				catch
				{
				}
				this.VerticalTimer.Interval = interval;
				this.VerticalTimer.Start();
				result = true;
			}
		}
		this.VerticalInterval = interval;
		return result;
	}

	/// <summary>
	/// Stops the timer but keeps it so it can be restarted; exceptions from Stop are ignored.
	/// </summary>
	protected virtual void KillVerticalScrollTimer()
	{
		if (this.VerticalTimer != null)
		{
			try
			{
				this.VerticalTimer.Stop();
			}
			catch
			{
			}
		}
	}

	/// <summary>
	/// Each tick scrolls one step, sized by GetDistanceForInterval of the current interval, in the
	/// stored direction, then switches the timer to VerticalInterval if that changed. The timer
	/// stops itself when atx is not an IClipboardHandler, when the drag is no longer active, or on
	/// any exception.
	/// </summary>
	protected virtual void VerticalScrollTimerTickHandler(object sender, EventArgs e)
	{
		if (this.atx is IClipboardHandler)
		{
			try
			{
				IClipboardHandler scrollHandler = this.l();
				if (scrollHandler == null || this.VerticalTimer == null || this.DragState != DragController.DragControllerState.PerformingMouseDrag)
				{
					this.KillVerticalScrollTimer();
				}
				else
				{
					scrollHandler.DoDragScrollVertical(DragController.GetDistanceForInterval(this.VerticalTimer.Interval), this.VerticalScrollForward);
					if (this.VerticalInterval != this.VerticalTimer.Interval)
					{
						try
						{
							this.VerticalTimer.Stop();
						}
						catch
						{
						}
						this.VerticalTimer.Interval = this.VerticalInterval;
						this.VerticalTimer.Start();
					}
				}
			}
			catch (Exception)
			{
				this.KillVerticalScrollTimer();
			}
		}
		else
		{
			this.KillVerticalScrollTimer();
		}
	}

	/// <summary>
	/// Mirrors SetVerticalScrollTimer for the horizontal axis, using HorizontalAutoScrollFlag and
	/// HorizontalInterval.
	/// </summary>
	protected virtual bool SetHorizontalScrollTimer(int interval)
	{
		bool result = false;
		if (this.HorizontalTimer == null)
		{
			result = true;
			this.HorizontalTimer = new System.Windows.Forms.Timer();
			this.HorizontalTimer.Tick += new EventHandler(this.HorizontalScrollTimerTickHandler);
		}
		if (!this.HorizontalTimer.Enabled)
		{
			this.HorizontalTimer.Interval = interval;
			this.HorizontalTimer.Start();
			result = true;
		}
		if (this.HorizontalAutoScrollFlag)
		{
			if (this.HorizontalTimer.Interval > interval)
			{
				try
				{
					this.HorizontalTimer.Stop();
				}
				catch
				{
				}
				this.HorizontalTimer.Interval = interval;
				this.HorizontalTimer.Start();
				result = true;
			}
		}
		this.HorizontalInterval = interval;
		return result;
	}

	protected virtual void KillHorizontalScrollTimer()
	{
		if (this.HorizontalTimer != null)
		{
			try
			{
				this.HorizontalTimer.Stop();
			}
			catch
			{
			}
		}
	}

	/// <summary>
	/// Mirrors VerticalScrollTimerTickHandler, scrolling horizontally with HorizontalScrollForward.
	/// </summary>
	protected virtual void HorizontalScrollTimerTickHandler(object sender, EventArgs e)
	{
		if (this.atx is IClipboardHandler)
		{
			try
			{
				IClipboardHandler scrollHandler = this.l();
				if (scrollHandler == null || this.HorizontalTimer == null || this.DragState != DragController.DragControllerState.PerformingMouseDrag)
				{
					this.KillHorizontalScrollTimer();
				}
				else
				{
					scrollHandler.DoDragScrollHorizontal(DragController.GetDistanceForInterval(this.HorizontalTimer.Interval), this.HorizontalScrollForward);
					if (this.HorizontalInterval != this.HorizontalTimer.Interval)
					{
						try
						{
							this.HorizontalTimer.Stop();
						}
						catch
						{
						}
						this.HorizontalTimer.Interval = this.HorizontalInterval;
						this.HorizontalTimer.Start();
					}
				}
			}
			catch (Exception)
			{
				this.KillHorizontalScrollTimer();
			}
		}
		else
		{
			this.KillHorizontalScrollTimer();
		}
	}

	public bool HorizontalAutoScroll
	{
		get
		{
			return this.HorizontalAutoScrollFlag;
		}
		set
		{
			this.HorizontalAutoScrollFlag = value;
		}
	}

	public bool VerticalAutoScroll
	{
		get
		{
			return this.VerticalAutoScrollFlag;
		}
		set
		{
			this.VerticalAutoScrollFlag = value;
		}
	}

	protected bool IsHorizontalTimerRunning
	{
		get
		{
			return this.HorizontalTimer != null && this.HorizontalTimer.Enabled;
		}
	}

	protected bool IsVerticalTimerRunning
	{
		get
		{
			return this.VerticalTimer != null && this.VerticalTimer.Enabled;
		}
	}

	/// <summary>
	/// Virtual so subclasses can observe state changes; all state access outside the key handlers
	/// goes through it.
	/// </summary>
	protected virtual DragController.DragControllerState DragState
	{
		get
		{
			return this.CurrentDragState;
		}
		set
		{
			this.CurrentDragState = value;
		}
	}

	protected virtual bool RightMouseButtonDrag
	{
		get
		{
			return this.RightButtonPressed;
		}
		set
		{
			this.RightButtonPressed = value;
		}
	}

	protected virtual bool RightButtonDragAllowed
	{
		get
		{
			return this.RightButtonDragAllowedFlag;
		}
		set
		{
			this.RightButtonDragAllowedFlag = value;
		}
	}

	/// <summary>
	/// Ready means no press. PotentialMouseDrag means pressed and captured but not yet past the
	/// drag rectangle. PerformingMouseDrag means StartDrag accepted. MouseButtonDown means
	/// StartDrag refused and the controller is waiting for release.
	/// </summary>
	protected enum DragControllerState
	{
		Ready,
		MouseButtonDown,
		PotentialMouseDrag,
		PerformingMouseDrag
	}
}
