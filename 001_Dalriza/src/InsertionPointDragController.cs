/*
 * Moves an insertion position with the keyboard and mouse, and grows or shrinks a selection
 * between that position and a fixed pivot through calls on c(). Arrow, Home, End and page keys
 * move the current position; without Shift they also reset the pivot and clear the selection,
 * while with Shift they extend it. A mouse press sets the positions and then hands off to
 * DragController, whose DragMove adjusts the selection as the pointer moves. An atx that is an
 * IDragHandler can veto selection changes through CanChangeSelection.
 */
using System;
using System.Windows.Forms;

using Dalriza.Controller;

public class InsertionPointDragController : DragController
{
	private bool allowDragSelection = true;

	public InsertionPointDragController(IInsertionPositionHandler client, bool canMouseDrag, bool allowDragSelection)
		: base(client as ControllerHost)
	{
		// canMouseDrag becomes AllowDrag; when it is false, a press still sets positions but no
		// drag begins.
		this.AllowDrag = canMouseDrag;
		this.allowDragSelection = allowDragSelection;
	}

	public override bool OnKeyDown(KeyEventArgs e)
	{
		base.OnKeyDown(e);
		if (e.Handled)
		{
			return false;
		}
		bool result = false;
		IComparableMatch position = this.c().GetCurrentInsertionPosition();
		IComparableMatch newPosition = position;
		switch (e.KeyCode)
		{
		case Keys.Prior:
			newPosition = this.c().MoveInsertionPositionPageUp(position, e.Control, e.Shift);
			result = true;
			break;
		case Keys.Next:
			newPosition = this.c().MoveInsertionPositionPageDown(position, e.Control, e.Shift);
			result = true;
			break;
		case Keys.End:
			newPosition = this.c().MoveInsertionPositionEnd(position, e.Control, e.Shift);
			result = true;
			break;
		case Keys.Home:
			newPosition = this.c().MoveInsertionPositionHome(position, e.Control, e.Shift);
			result = true;
			break;
		case Keys.Left:
			newPosition = this.c().MoveInsertionPositionLeft(position, e.Control, e.Shift);
			result = true;
			break;
		case Keys.Up:
			newPosition = this.c().MoveInsertionPositionUp(position, e.Control, e.Shift);
			result = true;
			break;
		case Keys.Right:
			newPosition = this.c().MoveInsertionPositionRight(position, e.Control, e.Shift);
			result = true;
			break;
		case Keys.Down:
			newPosition = this.c().MoveInsertionPositionDown(position, e.Control, e.Shift);
			result = true;
			break;
		// Escape clears the selection and leaves newPosition equal to the current position, so the
		// block below re-applies the unchanged position.
		case Keys.Escape:
			result = true;
			this.atx.ClearSelection();
			break;
		}
		if (result && newPosition != null)
		{
			bool flag = true;
			bool flag2 = true;
			if (this.atx is IDragHandler)
			{
				flag = this.f().CanChangeSelection(ref flag2);
			}
			if (flag)
			{
				this.c().SetCurrentInsertionPosition(newPosition);
				if (!e.Shift)
				{
					this.c().SetPivotInsertionPosition(newPosition);
					this.atx.ClearSelection();
				}
				else
				{
					this.SelectionRangeHelper(position, newPosition, e.Control);
				}
			}
		}
		e.Handled = result;
		return result;
	}

	/// <summary>
	/// Chooses, from the order of pivot, current and new positions, whether to extend or shrink the
	/// selection. With pivot 5 and current 8: new 10 moves away, so 8..10 is selected; new 6 stays
	/// on the current side, so 8..6 is unselected; new 3 crosses the pivot, so 8..5 is unselected
	/// and 5..3 selected. When current equals the pivot, the range is always selected.
	/// </summary>
	protected virtual void SelectionRangeHelper(IComparableMatch currentPosition, IComparableMatch newPosition, bool selectRows)
	{
		IComparableMatch pivotInsertionPosition = this.c().GetPivotInsertionPosition();
		int num = currentPosition.CompareTo(pivotInsertionPosition);
		int num2 = newPosition.CompareTo(currentPosition);
		int num3 = newPosition.CompareTo(pivotInsertionPosition);
		if (num == num2 || num == 0)
		{
			this.c().SelectPositionRange(currentPosition, newPosition, pivotInsertionPosition, selectRows, true);
		}
		else if (num == num3)
		{
			this.c().UnselectPositionRange(currentPosition, newPosition, pivotInsertionPosition, selectRows, false);
		}
		else
		{
			this.c().UnselectPositionRange(currentPosition, pivotInsertionPosition, pivotInsertionPosition, selectRows, false);
			this.c().SelectPositionRange(pivotInsertionPosition, newPosition, pivotInsertionPosition, selectRows, true);
		}
	}

	protected override bool OnLeftMouseButtonDown(ref ControllerMouseEvent e)
	{
		if (e.Handled)
		{
			return false;
		}
		// Whether Control is held is passed to GetInsertionPosition and as the selectRows argument
		// of the range selection.
		bool ctrl_for_drag_select = (Control.ModifierKeys & Keys.Control) != Keys.None;
		IComparableMatch position = this.c().GetInsertionPosition(e.Location, ctrl_for_drag_select);
		bool flag = true;
		bool flag2 = true;
		// flag3 records that CanChangeSelection was already asked, so it is asked at most once per
		// press. flag2 decides whether the base drag handling runs.
		bool flag3 = false;
		IDragHandler dragHandler = this.atx as IDragHandler;
		if (position != null)
		{
			if (dragHandler != null)
			{
				if (dragHandler.HasSelection)
				{
					flag = dragHandler.CanChangeSelection(ref flag2);
					flag3 = true;
				}
			}
			if (flag)
			{
				// A Shift-click selects from the existing pivot to the clicked position, or makes
				// the click the pivot when none exists.
				if ((Control.ModifierKeys & Keys.Shift) != Keys.None)
				{
					this.c().SetCurrentInsertionPosition(position);
					IComparableMatch pivotInsertionPosition = this.c().GetPivotInsertionPosition();
					if (pivotInsertionPosition != null)
					{
						if (dragHandler != null)
						{
							if (!flag3)
							{
								flag = dragHandler.CanChangeSelection(ref flag2);
							}
						}
						if (flag)
						{
							this.c().SelectPositionRange(pivotInsertionPosition, position, pivotInsertionPosition, ctrl_for_drag_select, false);
						}
					}
					else
					{
						this.c().SetPivotInsertionPosition(position);
					}
				}
				else
				{
					// A plain click clears the selection only when allowDragSelection is set, then
					// collapses current and pivot onto the clicked position.
					if (this.allowDragSelection)
					{
						if (dragHandler != null)
						{
							if (!flag3)
							{
								flag = dragHandler.CanChangeSelection(ref flag2);
							}
						}
						if (flag)
						{
							this.atx.ClearSelection();
						}
					}
					if (flag)
					{
						this.c().SetCurrentInsertionPosition(position);
						this.c().SetPivotInsertionPosition(position);
					}
				}
				// Only at this point does the press reach DragController, which may capture the
				// mouse and begin a selection drag.
				if (flag2)
				{
					return base.OnLeftMouseButtonDown(ref e);
				}
				return false;
			}
			return false;
		}
		return false;
	}

	protected override bool PrepareForDrag(ref ControllerMouseEvent e, bool overrideDrag)
	{
		return true;
	}

	protected override void NoDragPerformed()
	{
	}

	protected override bool StartDrag(ref ControllerMouseEvent e)
	{
		return this.c().InsertionPositionDragStarted();
	}

	/// <summary>
	/// The position under the pointer becomes current. If a pivot exists and the position changed,
	/// the selection is adjusted from the old current position; without a pivot, the position
	/// becomes the pivot.
	/// </summary>
	protected override void DragMove(ref ControllerMouseEvent e)
	{
		bool ctrl_for_drag_select = (Control.ModifierKeys & Keys.Control) != Keys.None;
		IComparableMatch position = this.c().GetInsertionPosition(e.Location, ctrl_for_drag_select);
		if (position != null)
		{
			IComparableMatch currentInsertionPosition = this.c().GetCurrentInsertionPosition();
			this.c().SetCurrentInsertionPosition(position, false);
			IComparableMatch pivotInsertionPosition = this.c().GetPivotInsertionPosition();
			if (pivotInsertionPosition != null)
			{
				if (!currentInsertionPosition.Matches(position))
				{
					this.SelectionRangeHelper(currentInsertionPosition, position, ctrl_for_drag_select);
				}
			}
			else
			{
				this.c().SetPivotInsertionPosition(position);
			}
		}
	}

	/// <summary>
	/// A final move at the release point makes the selection match it before completion is
	/// reported; CancelDrag reports completion without that move.
	/// </summary>
	protected override void EndDrag(ref ControllerMouseEvent e)
	{
		this.DragMove(ref e);
		this.c().InsertionPositionDragCompleted();
	}

	protected override void CancelDrag()
	{
		this.c().InsertionPositionDragCompleted();
	}

	/// <summary>
	/// Hides the base property: it reads and writes allowDragSelection, not the auto-scroll flag.
	/// </summary>
	public new bool HorizontalAutoScroll
	{
		get
		{
			return this.allowDragSelection;
		}
		set
		{
			this.allowDragSelection = value;
		}
	}
}
