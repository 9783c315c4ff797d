using System;
using System.Collections;
using System.Drawing;
using System.Reflection;
using System.Windows.Forms;
using Infragistics.Win.UltraWinScrollBar;
using Xunit;

namespace Dalriza.Tests.App
{
	/// <summary>
	/// ScrollHost puts a scrollable view beside a horizontal and a vertical scroll bar.
	/// </summary>
	public class ScrollHostTests
	{
		private class ScrollableView : Control, IScrollable
		{
			public Hashtable Bars = new Hashtable();

			public void SetScrollInfo(bool horizontal, UltraScrollBar scrollBar) { Bars[horizontal] = scrollBar; }
			public void PerformHorizontalScroll(ScrollEventArgs e) { }
			public void PerformVerticalScroll(ScrollEventArgs e) { }
			public event EventHandler ScrollInfoChanged { add { } remove { } }
		}

		[Fact]
		public void TheViewGetsBothBarsAndTheRoomBesideThem()
		{
			ScrollableView view = new ScrollableView();
			using (ScrollHost host = new ScrollHost(view))
			{
				host.Size = new Size(300, 200);

				UltraScrollBar horizontal = (UltraScrollBar)view.Bars[true];
				UltraScrollBar vertical = (UltraScrollBar)view.Bars[false];
				Assert.Equal(Orientation.Horizontal, horizontal.Orientation);
				Assert.Equal(Orientation.Vertical, vertical.Orientation);
				Assert.Same(host, horizontal.Parent);
				Assert.Same(host, view.Parent);

				Rectangle client = host.ClientRectangle;
				Assert.Equal(client.Bottom - horizontal.Height, horizontal.Top);
				Assert.Equal(client.Right - vertical.Width, vertical.Left);
				Assert.Equal(new Size(client.Width - vertical.Width, client.Height - horizontal.Height), view.ClientSize);
			}
		}

		[Fact]
		public void APlainChildFillsTheHost()
		{
			Panel child = new Panel();
			using (ScrollHost host = new ScrollHost(child))
			{
				host.Size = new Size(120, 80);
				Assert.Equal(host.ClientSize, child.ClientSize);
				Assert.Equal(1, host.Controls.Count);
			}
		}

		[Fact]
		public void ADiagramWiderThanItsWindowScrollsByTheWindowsBar()
		{
			DiagramModel model = new DiagramModel();
			ActionItem node = new ActionItem("Order");
			model.AddChildNode(node);
			ObjectElement client = new ObjectElement();
			client.Name = "Client";
			ObjectElement server = new ObjectElement();
			server.Name = "Server";
			node.Diagram.AddHeaderElement(client);
			node.Diagram.AddHeaderElement(server);

			using (ElementView2 window = new ElementView2(node))
			{
				window.ClientSize = new Size(300, 200);
				DiagramView2 view = window.DiagramView;
				view.Zoom = 4f;
				ScrollHost host = (ScrollHost)view.Parent;
				UltraScrollBar horizontal = null;
				foreach (Control control in host.Controls)
				{
					UltraScrollBar bar = control as UltraScrollBar;
					if ((bar != null) && (bar.Orientation == Orientation.Horizontal))
					{
						horizontal = bar;
					}
				}

				Assert.True(horizontal.Enabled);
				Assert.True(horizontal.Maximum > view.ClientSize.Width);
				Assert.Equal(view.ClientSize.Width, horizontal.LargeChange);

				typeof(UltraScrollBar).GetMethod("OnScroll", BindingFlags.Instance | BindingFlags.NonPublic)
					.Invoke(horizontal, new object[] { new ScrollEventArgs(ScrollEventType.ThumbPosition, 200) });
				Assert.Equal(new Point(50, 0), view.ConvertClientToLogical(Point.Empty));

				typeof(UltraScrollBar).GetMethod("OnScroll", BindingFlags.Instance | BindingFlags.NonPublic)
					.Invoke(horizontal, new object[] { new ScrollEventArgs(ScrollEventType.ThumbPosition, 100000) });
				Assert.Equal(horizontal.Maximum - view.ClientSize.Width, view.ConvertLogicalToClient(Point.Empty).X * -1);
			}
		}
	}
}
