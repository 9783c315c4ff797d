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

		private class Host : ControllerHost, IItemDragHost, cR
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
