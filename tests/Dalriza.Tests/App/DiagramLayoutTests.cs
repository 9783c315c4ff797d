using System;
using System.Collections;
using System.Drawing;
using Dalriza.SDB.Sequence;
using Xunit;

namespace Dalriza.Tests.App
{
	/// <summary>
	/// A diagram built from model calls is laid out through its views and painted.
	/// </summary>
	public class DiagramLayoutTests
	{
		private ObjectElement m_client;
		private ObjectElement m_server;
		private CallMessage m_call;
		private ActionElement m_action;
		private NoteElement2 m_note;
		private TimerSet m_timer;

		private EditContext BuildDiagram()
		{
			DiagramModel model = new DiagramModel();
			ActionItem node = new ActionItem("Order");
			model.AddChildNode(node);
			EditContext diagram = node.Diagram;

			m_client = new ObjectElement();
			m_client.Name = "Client";
			m_server = new ObjectElement();
			m_server.Name = "Server";
			diagram.AddHeaderElement(m_client);
			diagram.AddHeaderElement(m_server);

			m_call = new CallMessage();
			m_call.Text = "placeOrder";
			m_call.Source = m_client;
			m_call.Destination = m_server;
			m_action = new ActionElement();
			m_action.Name = "check stock";
			m_action.Source = m_server;
			m_note = new NoteElement2();
			m_note.Text = "stock is reserved";
			m_timer = new TimerSet();
			m_timer.Name = "timeout";
			m_timer.Source = m_client;

			diagram.AddBodyElement(m_call);
			diagram.AddBodyElement(m_action);
			diagram.AddBodyElement(m_note);
			diagram.AddBodyElement(m_timer);
			return diagram;
		}

		[Fact]
		public void ElementsStandInOrderAndTheMessageSpansItsLifelines()
		{
			EditContext diagram = BuildDiagram();
			using (DiagramView2 view = new DiagramView2())
			{
				view.Size = new Size(600, 400);
				view.Diagram = diagram;

				ArrayList views = view.BodyUI.SubElementUIs;
				Element2[] order = new Element2[] {m_call, m_action, m_note, m_timer};
				Assert.Equal(order.Length, views.Count);
				int previousBottom = int.MinValue;
				for (int i = 0; i < order.Length; i++)
				{
					DiagramElementUI elementView = (DiagramElementUI)views[i];
					Assert.Same(order[i], elementView.Element);
					Assert.True(elementView.IsDisplayable, order[i].GetType().Name + " is shown");
					Assert.True(elementView.DiagramRectangle.Height > 0, order[i].GetType().Name + " takes room");
					Assert.True(elementView.DiagramRectangle.Top >= previousBottom, order[i].GetType().Name + " stands below the element before it");
					previousBottom = elementView.DiagramRectangle.Bottom;
				}

				Lifeline2 client = view.BodyUI.FindLifeline(m_client);
				Lifeline2 server = view.BodyUI.FindLifeline(m_server);
				Assert.True(server.Location.X > client.Location.X, "the lifelines stand left to right");
				Rectangle message = view.GetMatchingElementUI(m_call).DiagramRectangle;
				Assert.Equal(client.Location.X, message.Left);
				Assert.Equal(server.Location.X, message.Right);
				Assert.True(client.Bottom >= previousBottom, "the lifelines run down past the last element");
			}
		}

		[Fact]
		public void TheDiagramIsPaintedToABitmap()
		{
			EditContext diagram = BuildDiagram();
			using (DiagramView2 view = new DiagramView2())
			{
				view.Size = new Size(600, 400);
				view.Diagram = diagram;
				Rectangle extent = view.DiagramExtent;
				using (Bitmap bitmap = new Bitmap(extent.Width, extent.Height))
				{
					using (Graphics graphics = Graphics.FromImage(bitmap))
						view.RenderDiagram(graphics);

					int dark = 0;
					for (int x = 0; x < bitmap.Width; x++)
					{
						for (int y = 0; y < bitmap.Height; y++)
						{
							if (bitmap.GetPixel(x, y).GetBrightness() < 0.5f)
								dark++;
						}
					}
					Assert.True(dark > 200, "the diagram's lines and texts are painted (" + dark + " dark pixels)");

					// The message's line runs between its lifelines at its guideline.
					DiagramElementUI message = view.GetMatchingElementUI(m_call);
					Rectangle area = message.DiagramRectangle;
					int y0 = message.Bounds.Top;
					bool lineFound = false;
					for (int y = area.Top; y <= area.Bottom && !lineFound; y++)
					{
						int run = 0;
						for (int x = area.Left + 2; x < area.Right - 2; x++)
						{
							if (bitmap.GetPixel(x, y).GetBrightness() < 0.5f)
								run++;
						}
						lineFound = run >= area.Width * 3 / 4;
					}
					Assert.True(lineFound, "a line runs from one lifeline to the other");
				}
			}
		}

		/// <summary>
		/// The width of the ink of the message's label (above its line) as the view paints it at its zoom.
		/// </summary>
		private int LabelInkWidth(DiagramView2 view)
		{
			Rectangle area = view.GetMatchingElementUI(m_call).DiagramRectangle;
			using (Bitmap bitmap = new Bitmap(view.Width, view.Height))
			{
				view.DrawToBitmap(bitmap, new Rectangle(Point.Empty, bitmap.Size));
				int left = int.MaxValue, right = -1;
				for (int y = (int)(area.Top * view.Zoom); y < area.Bottom * view.Zoom; y++)
				{
					int first = int.MaxValue, last = -1;
					for (int x = (int)((area.Left + 3) * view.Zoom); x < (area.Right - 15) * view.Zoom; x++)
					{
						if (bitmap.GetPixel(x, y).GetBrightness() < 0.5f)
						{
							first = Math.Min(first, x);
							last = x;
						}
					}
					if (last - first > area.Width * view.Zoom / 2)
						break;
					left = Math.Min(left, first);
					right = Math.Max(right, last);
				}
				return right - left;
			}
		}

		[Fact]
		public void AMessagesLabelIsPaintedWholeAtAZoomAboveAHundredPercent()
		{
			EditContext diagram = BuildDiagram();
			using (DiagramView2 view = new DiagramView2())
			{
				view.Size = new Size(1000, 600);
				view.Diagram = diagram;
				int whole = LabelInkWidth(view);
				view.MouseWheelZoom(2, 2);
				int zoomed = LabelInkWidth(view);
				Assert.True(zoomed >= whole * view.Zoom - 2, "\"placeOrder\" is " + whole + " pixels wide at 100 %, " + zoomed + " at " + view.Zoom * 100 + " %");
			}
		}

		[Fact]
		public void ARangeOfPositionsSelectsTheElementsBetweenThem()
		{
			EditContext diagram = BuildDiagram();
			using (DiagramView2 view = new DiagramView2())
			{
				view.Size = new Size(600, 400);
				view.Diagram = diagram;
				// the element after the first position, and the one before the second
				Assert.Same(view.GetMatchingElementUI(m_call), view.BodyUI.GetElementUIAtLocation(0, true, true));
				Assert.Same(view.GetMatchingElementUI(m_call), view.BodyUI.GetElementUIAtLocation(1, false, true));

				view.SelectPositionRange(new DropTarget(1, InsertionPositionArea.Body), new DropTarget(3, InsertionPositionArea.Body), null, false, true);
				Assert.False(view.GetMatchingElementUI(m_call).IsSelected);
				Assert.True(view.GetMatchingElementUI(m_action).IsSelected);
				Assert.True(view.GetMatchingElementUI(m_note).IsSelected);
				Assert.False(view.GetMatchingElementUI(m_timer).IsSelected);
			}
		}

		[Fact]
		public void ATableCellIsHitAtItsOwnRowAndColumn()
		{
			using (DiagramView2 view = new DiagramView2())
			{
				view.Size = new Size(600, 400);
				view.Diagram = BuildDiagram();
				ElementGrid table = (ElementGrid)view.CreateElementUI("CollectionElement", view.BodyUI);
				for (int row = 0; row < 2; row++)
				{
					table.BeginGroup();
					table.AddWeighted(1);
					table.AddWeighted(1);
				}
				table.Update(Dalriza.SDB.ModelUpdateEventType.InitialUpdate);
				for (int row = 0; row < 2; row++)
					for (int column = 0; column < 2; column++)
						table.SetText(row, column, "cell " + row + column);
				table.Layout(new ContentLayout(), 200);
				table.MoveTo(new Point(10, 10));

				ArrayList hits = new ArrayList();
				for (int x = 10; x < table.Rectangle.Right; x++)
					for (int y = 10; y < table.Rectangle.Bottom; y++)
					{
						int row, column;
						if (table.HitTest(new Point(x, y), out row, out column) && !hits.Contains(row * 10 + column))
							hits.Add(row * 10 + column);
					}
				hits.Sort();
				Assert.Equal(new object[] {0, 1, 10, 11}, hits.ToArray());
			}
		}

		[Fact]
		public void AHeaderViewUpdatedBeforeItIsBuiltReportsNoError()
		{
			new SequenceDiagramEditor.ApplicationController();
			using (DiagramView2 view = new DiagramView2())
			{
				EditContext diagram = BuildDiagram();
				view.Diagram = diagram;
				ElementGroupUI group = (ElementGroupUI)view.CreateElementUI(diagram.Header, view.BodyUI);
				string logged = ExceptionHandler.LastExceptionMessage;

				group.Update(Dalriza.SDB.ModelUpdateEventType.ContentChange);

				Assert.Equal(logged, ExceptionHandler.LastExceptionMessage);
			}
		}

		[Fact]
		public void EachScenarioTakesALaneOfItsOwnInTheBodysStrip()
		{
			using (DiagramView2 view = new DiagramView2())
			{
				view.Size = new Size(600, 400);
				view.Diagram = BuildDiagram();
				ElementStripLayout strip = view.BodyUI.ScenariosLayer;
				string[] scenarios = new string[] {"first", "second", "third"};
				foreach (string scenario in scenarios)
					view.BodyUI.AllocateBodyFlowSegment(scenario, 10);

				strip.PositionElements();

				ArrayList lanes = new ArrayList();
				foreach (string scenario in scenarios)
					if (!lanes.Contains(strip.GetElementBounds(scenario).Left))
						lanes.Add(strip.GetElementBounds(scenario).Left);
				Assert.Equal(3, lanes.Count);
			}
		}

		[Fact]
		public void DeletingALifelineFromTheWindowRemovesTheElementsThatRunToIt()
		{
			EditContext diagram = BuildDiagram();
			using (ElementView2 window = new ElementView2((ActionItem)diagram.GetOwner()))
			{
				window.DiagramView.Size = new Size(600, 400);
				window.DiagramView.DiagramView.Select(window.DiagramView.GetMatchingElementUI(m_server));

				Assert.True(window.HandleCommand(Dalriza.SDB.Commands.EditDelete));

				Assert.False(diagram.Header.SubElements.Contains(m_server));
				Assert.False(diagram.Body.SubElements.Contains(m_call));
				Assert.False(diagram.Body.SubElements.Contains(m_action));
				Assert.True(diagram.Body.SubElements.Contains(m_note));
				Assert.True(diagram.Body.SubElements.Contains(m_timer));
				Assert.Equal(2, window.DiagramView.BodyUI.SubElementUIs.Count);
			}
		}

		[Fact]
		public void UndoingTheDeletionBringsTheLifelineAndItsElementsBack()
		{
			EditContext diagram = BuildDiagram();
			ActionItem node = (ActionItem)diagram.GetOwner();
			DiagramModel model = (DiagramModel)node.Parent;
			using (ElementView2 window = new ElementView2(node))
			{
				window.DiagramView.Size = new Size(600, 400);
				window.DiagramView.DiagramView.Select(window.DiagramView.GetMatchingElementUI(m_server));
				Assert.True(window.HandleCommand(Dalriza.SDB.Commands.EditDelete));

				Assert.NotNull(model.UndoManager.Undo());
				Assert.Equal(new object[] {m_client, m_server}, diagram.Header.SubElements.ToArray());
				Assert.Equal(new object[] {m_call, m_action, m_note, m_timer}, diagram.Body.SubElements.ToArray());
				Assert.Same(m_server, m_call.Destination);

				model.UndoManager.Redo();
				Assert.False(diagram.Header.SubElements.Contains(m_server));
				Assert.False(diagram.Body.SubElements.Contains(m_call));
			}
		}
	}
}
