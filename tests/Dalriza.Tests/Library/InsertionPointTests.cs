using System;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;
using Dalriza.Controller;
using Xunit;

namespace Dalriza.Tests.Library
{
	public class InsertionPointTests
	{
		private class Position : IComparableMatch
		{
			public int Line;
			public Position(int line) { Line = line; }
			public int CompareTo(object obj) { return Line.CompareTo(((Position)obj).Line); }
			public bool Matches(IComparableMatch other) { return CompareTo(other) == 0; }
		}

		private class Host : ControllerHost, IInsertionPositionHandler
		{
			public Control Control = new Control();
			public Position Current = new Position(0);
			public Position Pivot;
			public ArrayList Calls = new ArrayList();

			public Control GetControl() { return Control; }
			public IControllerItem HitTest(Point p) { return null; }
			public bool PerformHitTest(ref ControllerMouseEvent mouseEvent) { return true; }
			public ArrayList GetMouseControllers(IControllerItem item, ref ControllerMouseEvent mouseEvent) { return new ArrayList(); }
			public ArrayList GetKeyboardControllers() { return new ArrayList(); }
			public ArrayList GetAllControllers() { return new ArrayList(); }
			public void OnMouseUp(ref ControllerMouseEvent mouseEvent) { }
			public void ClearSelection() { Calls.Add("clear"); }

			public IComparableMatch GetInsertionPosition(Point p, bool selectRows) { return new Position(p.Y / 10); }
			public IComparableMatch GetCurrentInsertionPosition() { return Current; }
			public void SetCurrentInsertionPosition(IComparableMatch position) { Current = (Position)position; }
			public void SetCurrentInsertionPosition(IComparableMatch position, bool scroll) { Current = (Position)position; }
			public IComparableMatch GetPivotInsertionPosition() { return Pivot; }
			public void SetPivotInsertionPosition(IComparableMatch position) { Pivot = (Position)position; }
			private IComparableMatch Move(IComparableMatch p, int by) { return new Position(Math.Max(0, ((Position)p).Line + by)); }
			public IComparableMatch MoveInsertionPositionUp(IComparableMatch p, bool control, bool shift) { return Move(p, -1); }
			public IComparableMatch MoveInsertionPositionDown(IComparableMatch p, bool control, bool shift) { return Move(p, 1); }
			public IComparableMatch MoveInsertionPositionLeft(IComparableMatch p, bool control, bool shift) { return Move(p, -1); }
			public IComparableMatch MoveInsertionPositionRight(IComparableMatch p, bool control, bool shift) { return Move(p, 1); }
			public IComparableMatch MoveInsertionPositionPageUp(IComparableMatch p, bool control, bool shift) { return Move(p, -10); }
			public IComparableMatch MoveInsertionPositionPageDown(IComparableMatch p, bool control, bool shift) { return Move(p, 10); }
			public IComparableMatch MoveInsertionPositionHome(IComparableMatch p, bool control, bool shift) { return new Position(0); }
			public IComparableMatch MoveInsertionPositionEnd(IComparableMatch p, bool control, bool shift) { return new Position(99); }
			public void SelectPositionRange(IComparableMatch from, IComparableMatch to, IComparableMatch pivot, bool selectRows, bool select) { Calls.Add("select " + ((Position)from).Line + "-" + ((Position)to).Line); }
			public void UnselectPositionRange(IComparableMatch from, IComparableMatch to, IComparableMatch pivot, bool selectRows, bool select) { Calls.Add("unselect " + ((Position)from).Line + "-" + ((Position)to).Line); }
			public bool InsertionPositionDragStarted() { Calls.Add("drag"); return true; }
			public void InsertionPositionDragCompleted() { Calls.Add("done"); }
		}

		[Fact]
		public void KeysAndTheMouseMoveTheInsertionPointAndDraggingSelectsARange()
		{
			Host host = new Host();
			InsertionPointDragController controller = new InsertionPointDragController(host, true, true);

			controller.OnKeyDown(new KeyEventArgs(Keys.Down));
			controller.OnKeyDown(new KeyEventArgs(Keys.Next));
			Assert.Equal(11, host.Current.Line);
			Assert.Equal(11, host.Pivot.Line);
			controller.OnKeyDown(new KeyEventArgs(Keys.Up | Keys.Shift));
			Assert.Equal(10, host.Current.Line);
			Assert.Equal(11, host.Pivot.Line);

			host.Calls.Clear();
			ControllerMouseEvent down = new ControllerMouseEvent(MouseButtons.Left, MouseAction.Down, new Point(5, 20));
			controller.OnMouseDown(ref down);
			Assert.Equal(2, host.Current.Line);
			Assert.Equal(2, host.Pivot.Line);
			ControllerMouseEvent move = new ControllerMouseEvent(MouseButtons.Left, MouseAction.Move, new Point(5, 60));
			controller.OnMouseMove(ref move);
			ControllerMouseEvent up = new ControllerMouseEvent(MouseButtons.Left, MouseAction.Up, new Point(5, 60));
			controller.OnMouseUp(ref up);
			Assert.Equal(6, host.Current.Line);
			Assert.Contains("drag", host.Calls.ToArray());
			Assert.Contains("done", host.Calls.ToArray());
		}
	}
}
