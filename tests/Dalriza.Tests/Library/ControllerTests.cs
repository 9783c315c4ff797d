using System.Collections;
using System.Drawing;
using System.Windows.Forms;
using Dalriza.Controller;
using Xunit;

namespace Dalriza.Tests.Library
{
	public class ControllerTests
	{
		private class Item : IControllerItem
		{
			public Rectangle Bounds;
			public Item(Rectangle bounds) { Bounds = bounds; }
			public bool Matches(IControllerItem other) { return other == this; }
			public bool IsClickable { get { return true; } }
			public bool IsDoubleClickable { get { return true; } }
			public bool IsDraggable { get { return true; } }
			public bool IsSelectable { get { return false; } }
		}

		private class Host : ControllerHost, IItemDragHost, cR, IScrollHandler, IDataTipHandler
		{
			public Control Control = new Control();
			public ArrayList Items = new ArrayList();
			public ArrayList Controllers = new ArrayList();
			public ArrayList Calls = new ArrayList();

			public Control GetControl() { return Control; }
			public IControllerItem HitTest(Point p)
			{
				foreach (Item item in Items)
					if (item.Bounds.Contains(p))
						return item;
				return null;
			}
			public bool PerformHitTest(ref ControllerMouseEvent mouseEvent) { return true; }
			public ArrayList GetMouseControllers(IControllerItem item, ref ControllerMouseEvent mouseEvent) { return Controllers; }
			public ArrayList GetKeyboardControllers() { return Controllers; }
			public ArrayList GetAllControllers() { return Controllers; }
			public void OnMouseUp(ref ControllerMouseEvent mouseEvent) { }
			public void ClearSelection() { }

			public bool PrepareForDragItem(IControllerItem item, ref ControllerMouseEvent mouseEvent, bool overrideDrag) { Calls.Add("prepare"); return true; }
			public bool OnDragItemStart(Point p, bool controlPressed) { Calls.Add("start " + p.X + "," + p.Y); return true; }
			public void OnDragItemMove(Point p, bool controlPressed) { Calls.Add("move " + p.X + "," + p.Y); }
			public void OnDragItemEnd(Point p, bool controlPressed, bool cancelled) { Calls.Add((cancelled ? "cancel " : "end ") + p.X + "," + p.Y); }
			public void NoDragPerformed() { Calls.Add("none"); }
			public void DragKeyDown(KeyEventArgs e) { }
			public void DragKeyUp(KeyEventArgs e) { }

			public void MouseEnterItem(IControllerItem item) { Calls.Add("enter"); }
			public void MouseOverItem(IControllerItem item, Point p) { Calls.Add("over"); }
			public void MouseLeaveItem(IControllerItem item) { Calls.Add("leave"); }

			public TextBox Editor = new TextBox();
			public bool ShouldEditItem(IControllerItem item, EnterEditModeReason reason) { Calls.Add("should " + reason); return true; }
			public Control EditItem(IControllerItem item) { Calls.Add("edit"); return Editor; }
			public void ExitEditMode(IControllerItem item, Control editor) { Calls.Add("exit"); }
			public void CancelEdit(IControllerItem item, Control editor) { Calls.Add("cancel"); }
			public void ClearEdit(IControllerItem item, Control editor) { Calls.Add("clear"); }

			public void ItemClicked(IControllerItem item, Point p, bool controlPressed) { Calls.Add("click " + p.X + "," + p.Y); }
			public void ItemDoubleClicked(IControllerItem item, Point p, bool controlPressed) { Calls.Add("double " + p.X + "," + p.Y); }
		}

		private static void Send(CompositeController controller, MouseAction action, int x, int y)
		{
			ControllerMouseEvent e = new ControllerMouseEvent(MouseButtons.Left, action, new Point(x, y));
			if (action == MouseAction.Down)
				controller.OnMouseDown(ref e);
			else if (action == MouseAction.Up)
				controller.OnMouseUp(ref e);
			else
				controller.OnMouseMove(ref e);
		}

		[Fact]
		public void TheCompositeControllerTurnsMouseEventsIntoHoverAndDragCalls()
		{
			Host host = new Host();
			host.Items.Add(new Item(new Rectangle(0, 0, 50, 50)));
			host.Controllers.Add(new HoverController(host));
			host.Controllers.Add(new ItemDragController(host, true, true));
			CompositeController controller = new CompositeController(host);

			Send(controller, MouseAction.Move, 10, 10);
			Send(controller, MouseAction.Move, 12, 12);
			Send(controller, MouseAction.Move, 80, 80);
			Assert.Equal(new object[] { "enter", "over", "leave" }, host.Calls.ToArray());

			host.Calls.Clear();
			Send(controller, MouseAction.Down, 10, 10);
			Send(controller, MouseAction.Move, 11, 11);
			Assert.Equal(new object[] { "prepare" }, host.Calls.ToArray());
			Send(controller, MouseAction.Move, 40, 40);
			Send(controller, MouseAction.Move, 45, 42);
			Send(controller, MouseAction.Up, 45, 42);
			Assert.Equal(new object[] { "prepare", "start 10,10", "move 45,42", "end 45,42" }, Filter(host.Calls));

			// the drag's end ends its capture: a press beside the item drags nothing
			host.Calls.Clear();
			Send(controller, MouseAction.Down, 80, 80);
			Send(controller, MouseAction.Move, 120, 120);
			Send(controller, MouseAction.Up, 120, 120);
			Assert.Empty(Filter(host.Calls));
		}

		[Fact]
		public void InlineEditingStartsOnF2OrAMouseUpAndEndsOnReturnOrEscape()
		{
			Host host = new Host();
			Item item = new Item(new Rectangle(0, 0, 50, 50));
			InlineEditController controller = new InlineEditController(host);

			controller.OnKeyDown(new KeyEventArgs(Keys.F2));
			Assert.Empty(host.Calls);

			controller.SetEditItem(item);
			controller.OnKeyDown(new KeyEventArgs(Keys.F2));
			Assert.True(controller.IsEditorActive);
			controller.OnKeyDown(new KeyEventArgs(Keys.Return));
			Assert.False(controller.IsEditorActive);

			ControllerMouseEvent up = new ControllerMouseEvent(MouseButtons.Left, MouseAction.Up, new Point(5, 5));
			controller.OnMouseUp(ref up);
			Assert.True(controller.IsEditorActive);
			controller.OnKeyDown(new KeyEventArgs(Keys.Escape));

			Assert.Equal(new object[] { "should Keyboard", "edit", "exit", "should Mouse", "edit", "cancel" }, host.Calls.ToArray());
		}

		[Fact]
		public void AnExternalDropStartsMovesAndEndsADragOnTheHost()
		{
			Host host = new Host();
			Item item = new Item(new Rectangle(0, 0, 50, 50));
			ExternalDropController controller = new ExternalDropController(host);
			Point origin = host.Control.PointToScreen(Point.Empty);

			controller.OnDragEnter(item, new Point(origin.X + 5, origin.Y + 5));
			controller.OnDragOver(new Point(origin.X + 20, origin.Y + 30));
			controller.OnDragDrop(new Point(origin.X + 20, origin.Y + 30));
			Assert.Equal(new object[] { "prepare", "start 5,5", "move 20,30", "end 20,30" }, host.Calls.ToArray());

			host.Calls.Clear();
			controller.OnDragEnter(item, new Point(origin.X + 1, origin.Y + 1));
			controller.OnDragLeave();
			Assert.Equal(new object[] { "prepare", "start 1,1", "cancel 0,0" }, host.Calls.ToArray());
		}

		[Fact]
		public void ClicksOnAnItemReportAClickThenADoubleClick()
		{
			Host host = new Host();
			host.Items.Add(new Item(new Rectangle(0, 0, 50, 50)));
			ItemClickController controller = new ItemClickController(host);

			controller.ReportClick(new Point(5, 5), false);
			controller.ReportClick(new Point(6, 6), false);
			controller.ReportClick(new Point(80, 80), false);
			controller.ReportClick(new Point(7, 7), false);
			Assert.Equal(new object[] { "click 5,5", "double 6,6", "click 7,7" }, host.Calls.ToArray());
		}

		private static object[] Filter(ArrayList calls)
		{
			ArrayList dragCalls = new ArrayList();
			foreach (string call in calls)
				if (call != "enter" && call != "over" && call != "leave")
					dragCalls.Add(call);
			return dragCalls.ToArray();
		}
	}
}
