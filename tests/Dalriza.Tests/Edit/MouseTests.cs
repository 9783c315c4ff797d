using System;
using System.Drawing;
using System.Reflection;
using System.Windows.Forms;
using Xunit;

namespace Dalriza.Tests.Edit
{
	/// <summary>
	/// The diagram view's mouse: a click selects an element's view, a drag moves a body element
	/// (DiagramElementUI.GetDragEffect -> FlowDragTool -> the view's drop), undoably.
	/// </summary>
	public class MouseTests
	{
		private static void Mouse(Control control, string handler, Point point)
		{
			MethodInfo method = typeof(Control).GetMethod(handler, BindingFlags.Instance | BindingFlags.NonPublic);
			method.Invoke(control, new object[] {new MouseEventArgs(MouseButtons.Left, 1, point.X, point.Y, 0)});
		}

		private static Point Centre(DiagramView2 view, DiagramElement element)
		{
			Rectangle area = view.GetMatchingElementUI(element).DiagramRectangle;
			return view.ConvertLogicalToClient(new Point(area.Left + area.Width / 2, area.Top + area.Height / 2));
		}

		[Fact]
		public void AClickSelectsAndADragMovesTheElementUndoably()
		{
			DiagramModel model = new DiagramModel();
			ActionItem node = new ActionItem("Order");
			model.AddChildNode(node);
			EditContext diagram = node.Diagram;
			ObjectElement client = new ObjectElement();
			client.Name = "Client";
			ObjectElement server = new ObjectElement();
			server.Name = "Server";
			diagram.AddHeaderElement(client);
			diagram.AddHeaderElement(server);
			CallMessage call = new CallMessage();
			call.Text = "placeOrder";
			call.Source = client;
			call.Destination = server;
			ActionElement action = new ActionElement();
			action.Name = "check stock";
			action.Source = server;
			NoteElement2 note = new NoteElement2();
			note.Text = "stock is reserved";
			diagram.AddBodyElement(call);
			diagram.AddBodyElement(action);
			diagram.AddBodyElement(note);

			using (ElementView2 window = new ElementView2(node))
			{
				DiagramView2 view = window.DiagramView;
				view.Size = new Size(600, 400);
				Point from = Centre(view, note);
				Mouse(view, "OnMouseDown", from);
				Assert.Equal(new object[] {note}, view.DiagramView.GetElements().ToArray());

				Rectangle target = view.GetMatchingElementUI(call).DiagramRectangle;
				Point to = view.ConvertLogicalToClient(new Point(target.Left + target.Width / 2, target.Top + 1));
				Mouse(view, "OnMouseMove", new Point(from.X, from.Y - 10));
				Mouse(view, "OnMouseMove", to);
				Mouse(view, "OnMouseUp", to);

				Assert.Equal(new object[] {note, call, action}, diagram.Body.SubElements.ToArray());
				Assert.True(view.GetMatchingElementUI(note).DiagramRectangle.Bottom <= view.GetMatchingElementUI(call).DiagramRectangle.Top, "the note is drawn above the message");
				Assert.NotNull(model.UndoManager.Undo());
				Assert.Equal(new object[] {call, action, note}, diagram.Body.SubElements.ToArray());
			}
		}

		/// <summary>
		/// Holds Ctrl down (or lets it go) where Mono's X11 driver keeps the keys pressed, which Control.ModifierKeys reads.
		/// </summary>
		internal static void HoldCtrl(bool down)
		{
			Assembly forms = typeof(Control).Assembly;
			object keyboard = forms.GetType("System.Windows.Forms.XplatUIX11").GetField("Keyboard", BindingFlags.Static | BindingFlags.NonPublic).GetValue(null);
			byte[] keys = (byte[])keyboard.GetType().GetField("key_state_table", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(keyboard);
			keys[(int)Keys.ControlKey] = (byte)(down ? 0x80 : 0);
		}

		private static void Wheel(Control control, int delta)
		{
			MethodInfo method = typeof(Control).GetMethod("OnMouseWheel", BindingFlags.Instance | BindingFlags.NonPublic);
			method.Invoke(control, new object[] {new MouseEventArgs(MouseButtons.None, 0, 100, 100, delta)});
		}

		[Fact]
		public void TheWheelWithCtrlZoomsTheDiagramInAndOutAndWithoutItLeavesTheZoom()
		{
			ActionItem node = new ActionItem("Order");
			new DiagramModel().AddChildNode(node);
			ObjectElement client = new ObjectElement();
			client.Name = "Client";
			node.Diagram.AddHeaderElement(client);

			using (ElementView2 window = new ElementView2(node))
			{
				DiagramView2 view = window.DiagramView;
				view.Size = new Size(600, 400);
				HoldCtrl(true);
				try
				{
					Wheel(view, 120);
					Assert.Equal(1.25f, view.Zoom, 3);
					Wheel(view, -240);
					Assert.Equal(0.8f, view.Zoom, 3);
				}
				finally
				{
					HoldCtrl(false);
				}
				Wheel(view, -120);
				Assert.Equal(0.8f, view.Zoom, 3);
			}
		}

		/// <summary>A diagram window that shows the note alone; a drag from one point to another through a step towards it.</summary>
		private static ElementView2 OpenWithNote(FreeNote note)
		{
			DiagramModel model = new DiagramModel();
			ActionItem node = new ActionItem("Order");
			model.AddChildNode(node);
			node.Diagram.AddBodyElement(note);
			return new ElementView2(node);
		}

		private static void Drag(Control view, Point from, Point to)
		{
			Mouse(view, "OnMouseDown", from);
			Mouse(view, "OnMouseMove", new Point(from.X + Math.Sign(to.X - from.X) * 10, from.Y + Math.Sign(to.Y - from.Y) * 10));
			Mouse(view, "OnMouseMove", to);
			Mouse(view, "OnMouseUp", to);
		}

		[Fact]
		public void DraggingAFreeNotesCornerResizesItsBox()
		{
			FreeNote note = new FreeNote();
			note.Text = "to check";

			using (ElementView2 window = OpenWithNote(note))
			{
				DiagramView2 view = window.DiagramView;
				view.Size = new Size(600, 400);
				Rectangle before = view.GetMatchingElementUI(note).DiagramRectangle;
				Point corner = view.ConvertLogicalToClient(new Point(before.Right - 2, before.Bottom - 2));
				Drag(view, corner, new Point(corner.X + 30, corner.Y + 20));

				Rectangle after = view.GetMatchingElementUI(note).DiagramRectangle;
				Assert.True(after.Width > before.Width + 30, before + " -> " + after);
				Assert.True(after.Height > before.Height + 20, before + " -> " + after);
			}
		}

		[Fact]
		public void ANoteMadeNarrowByDraggingItsEdgeIsPaintedOnMoreThanOneLine()
		{
			FreeNote note = new FreeNote();
			note.Text = "The order is kept for thirty minutes while the payment gateway confirms the card; after that the reserved items return to stock.";

			using (ElementView2 window = OpenWithNote(note))
			using (Bitmap bitmap = new Bitmap(800, 400))
			{
				DiagramView2 view = window.DiagramView;
				view.Size = bitmap.Size;
				Rectangle box = view.GetMatchingElementUI(note).DiagramRectangle;
				Point edge = view.ConvertLogicalToClient(new Point(box.Right - 2, box.Top + box.Height / 2));
				Drag(view, edge, new Point(edge.X - (box.Width - 130) / 2, edge.Y));
				box = view.GetMatchingElementUI(note).DiagramRectangle;
				view.DrawToBitmap(bitmap, new Rectangle(Point.Empty, bitmap.Size));

				int lines = 0;
				bool inked = false;
				for (int y = box.Top + 3; y < box.Bottom - 3; y++)
				{
					bool ink = false;
					for (int x = box.Left + 3; x < box.Right - 3 && !ink; x++)
						ink = bitmap.GetPixel(x, y).GetBrightness() < 0.5f;
					if (ink && !inked)
						lines++;
					inked = ink;
				}
				Assert.True(lines > 1, "the note's " + box.Width + " pixels wide box shows " + lines + " line(s)");
			}
		}
	}
}
