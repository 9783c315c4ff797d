using System;
using System.Collections;
using System.Drawing;
using Dalriza.SDB;
using Xunit;

namespace Dalriza.Tests.Edit
{
	/// <summary>
	/// The main window's edit commands run by a diagram's window (ElementView2.HandleCommand, where the
	/// window's dispatch hands them), undone and redone through the model's undo manager as the window does.
	/// </summary>
	public class EditCommandTests
	{
		private DiagramModel m_model;
		private EditContext m_diagram;
		private ObjectElement m_client;
		private ObjectElement m_server;
		private CallMessage m_call;
		private ActionElement m_action;
		private NoteElement2 m_note;

		private ElementView2 OpenDiagram()
		{
			m_model = new DiagramModel();
			ActionItem node = new ActionItem("Order");
			m_model.AddChildNode(node);
			m_diagram = node.Diagram;
			m_client = new ObjectElement();
			m_client.Name = "Client";
			m_server = new ObjectElement();
			m_server.Name = "Server";
			m_diagram.AddHeaderElement(m_client);
			m_diagram.AddHeaderElement(m_server);
			m_call = new CallMessage();
			m_call.Source = m_client;
			m_call.Destination = m_server;
			m_action = new ActionElement();
			m_action.Source = m_server;
			m_note = new NoteElement2();
			m_note.Text = "note";
			m_diagram.AddBodyElement(m_call);
			m_diagram.AddBodyElement(m_action);
			m_diagram.AddBodyElement(m_note);
			ElementView2 window = new ElementView2(node);
			window.DiagramView.Size = new Size(600, 400);
			return window;
		}

		private void Select(ElementView2 window, DiagramElement element)
		{
			window.DiagramView.DiagramView.Select(window.DiagramView.GetMatchingElementUI(element));
		}

		private void Undo()
		{
			Assert.NotNull(m_model.UndoManager.Undo());
			m_model.FireUpdateEvent(null, ModelUpdateEventType.ContentChange, 0);
		}

		private void Redo()
		{
			Assert.NotNull(m_model.UndoManager.Redo());
			m_model.FireUpdateEvent(null, ModelUpdateEventType.ContentChange, 0);
		}

		private ArrayList Body
		{
			get {return m_diagram.Body.SubElements;}
		}

		[Fact]
		public void EachAddCommandInsertsItsElementAfterTheSelectionAndTheViewDrawsIt()
		{
			Commands[] commands = new Commands[] {Commands.SequenceDiagramAddMessage, Commands.SequenceDiagramAddCallMessage,
				Commands.SequenceDiagramAddAsynchronousMessage, Commands.SequenceDiagramAddReturnMessage, Commands.SequenceDiagramAddCreateMessage,
				Commands.SequenceDiagramAddDestroyMessage, Commands.SequenceDiagramAddDestroyElement, Commands.SequenceDiagramAddAction,
				Commands.SequenceDiagramAddState, Commands.SequenceDiagramAddSteadyState, Commands.SequenceDiagramAddFlowNote,
				Commands.SequenceDiagramFreeNoteInsert, Commands.SequenceDiagramAddSubDiagram, Commands.SequenceDiagramAddBlock,
				Commands.SequenceDiagramAddScenarioStart, Commands.SequenceDiagramAddTimerStart,
				Commands.SequenceDiagramAddTimerStop, Commands.SequenceDiagramAddTimerExpiration};
			foreach (Commands command in commands)
			{
				using (ElementView2 window = OpenDiagram())
				{
					Select(window, m_call);
					Assert.True(window.HandleCommand(command), command + " runs");

					ElementBase added = Body[1] as ElementBase;
					Assert.True(added != null && added != m_action, command + " inserts its element after the selected message");
					Assert.Same(m_client, added.Source);
					Assert.Same(m_server, added.Destination);
					DiagramElementUI view = window.DiagramView.GetMatchingElementUI(added);
					Assert.True(view != null, command + ": the element has a view");
					Assert.Equal(new DiagramElement[] {added}, window.DiagramView.DiagramView.GetElements().ToArray());

					Undo();
					Assert.Equal(new object[] {m_call, m_action, m_note}, Body.ToArray());
					Redo();
					Assert.Same(added, Body[1]);
				}
			}
		}

		[Fact]
		public void CutAndPasteMovesTheElementsAndUndoPutsThemBack()
		{
			using (ElementView2 window = OpenDiagram())
			{
				Select(window, m_note);
				Assert.True(window.HandleCommand(Commands.EditCut));
				Assert.True(window.DiagramView.GetMatchingElementUI(m_note).DisplayAsCut);
				Select(window, m_call);
				Assert.True(window.HandleCommand(Commands.EditPaste));

				Assert.Equal(new object[] {m_call, m_note, m_action}, Body.ToArray());
				Assert.Equal(3, window.DiagramView.BodyUI.SubElementUIs.Count);
				Undo();
				Assert.Equal(new object[] {m_call, m_action, m_note}, Body.ToArray());
				Redo();
				Assert.Equal(new object[] {m_call, m_note, m_action}, Body.ToArray());
			}
		}

		[Fact]
		public void CopyAndPasteInsertsCopiesAfterTheSelection()
		{
			using (ElementView2 window = OpenDiagram())
			{
				Select(window, m_call);
				Assert.True(window.HandleCommand(Commands.EditCopy));
				Select(window, m_note);
				Assert.True(window.HandleCommand(Commands.EditPaste));

				Assert.Equal(4, Body.Count);
				CallMessage copy = Body[3] as CallMessage;
				Assert.True(copy != null && copy != m_call, "a copy of the message stands after the note");
				Assert.Same(m_client, copy.Source);
				Assert.Same(m_server, copy.Destination);
				Assert.NotNull(window.DiagramView.GetMatchingElementUI(copy));
				Undo();
				Assert.Equal(new object[] {m_call, m_action, m_note}, Body.ToArray());
			}
		}

		[Fact]
		public void BringToFrontAndSendToBackReorderFreeNotesUndoably()
		{
			using (ElementView2 window = OpenDiagram())
			{
				Assert.True(window.HandleCommand(Commands.SequenceDiagramFreeNoteInsert));
				FreeNote first = (FreeNote)window.DiagramView.DiagramView.GetElements()[0];
				Assert.True(window.HandleCommand(Commands.SequenceDiagramFreeNoteInsert));
				FreeNote second = (FreeNote)window.DiagramView.DiagramView.GetElements()[0];
				Assert.True(Body.IndexOf(first) < Body.IndexOf(second));

				Select(window, first);
				Assert.True(window.HandleCommand(Commands.DiagramBringToFront));
				Assert.True(Body.IndexOf(first) > Body.IndexOf(second));
				Select(window, first);
				Assert.True(window.HandleCommand(Commands.DiagramSendToBack));
				Assert.Same(first, Body[0]);
				Undo();
				Assert.True(Body.IndexOf(first) > Body.IndexOf(second));
				Redo();
				Assert.Same(first, Body[0]);
			}
		}

		[Fact]
		public void WithFreeNotesSentToBackAnActionIsAddedRightAfterTheSelection()
		{
			using (ElementView2 window = OpenDiagram())
			{
				for (int i = 0; i < 2; i++)
				{
					Assert.True(window.HandleCommand(Commands.SequenceDiagramFreeNoteInsert));
					Assert.True(window.HandleCommand(Commands.DiagramSendToBack));
				}
				Select(window, m_call);
				Assert.True(window.HandleCommand(Commands.SequenceDiagramAddAction));

				Assert.IsType<FreeNote>(Body[1]);
				Assert.Same(m_call, Body[2]);
				Assert.Same(window.DiagramView.DiagramView.GetElements()[0], Body[3]);
				Assert.Same(m_action, Body[4]);
			}
		}

		[Fact]
		public void ABlocksElseAndEndJoinItsLifelineAndItsBraceRunsDownToEach()
		{
			using (ElementView2 window = OpenDiagram())
			{
				Select(window, m_call);
				Assert.True(window.HandleCommand(Commands.SequenceDiagramAddBlock));
				BlockStart block = (BlockStart)Body[1];
				Select(window, m_action);
				Assert.True(window.HandleCommand(Commands.SequenceDiagramAddElseBlock));
				TextCaption divider = (TextCaption)Body[3];
				Select(window, m_server);
				Assert.True(window.HandleCommand(Commands.SequenceDiagramAddBlockEnd));
				BlockEnd end = (BlockEnd)Body[5];

				// the block stands on the client; the else and the end were added beside the server's elements
				Assert.Same(m_client, divider.Source);
				Assert.Same(m_client, end.Source);
				Assert.Same(divider, m_diagram.Body.FindEndpointAfter(block));
				Assert.Same(end, m_diagram.Body.FindEndpointAfter(divider));
				Assert.Same(block, end.Start);

				Lifeline2 client = window.DiagramView.BodyUI.FindLifeline(m_client);
				DiagramElementUI blockView = window.DiagramView.GetMatchingElementUI(block);
				DiagramElementUI dividerView = window.DiagramView.GetMatchingElementUI(divider);
				DiagramElementUI endView = window.DiagramView.GetMatchingElementUI(end);
				Assert.True(endView != null && endView.IsDisplayable, "the end is drawn");
				Assert.NotEqual(Rectangle.Empty, client.GetReservedSegment(true, blockView));
				Assert.Equal(dividerView.DiagramRectangle.Top, client.GetSegmentBottom(blockView));
				Assert.Equal(endView.DiagramRectangle.Top, client.GetSegmentBottom(dividerView));
			}
		}

		[Fact]
		public void UndoAndRedoGoOneStepAtATime()
		{
			using (ElementView2 window = OpenDiagram())
			{
				Select(window, m_call);
				Assert.True(window.HandleCommand(Commands.SequenceDiagramAddAction));
				Assert.True(window.HandleCommand(Commands.SequenceDiagramAddFlowNote));
				object[] added = Body.ToArray();
				Assert.Equal(5, added.Length);

				Undo();
				Assert.Equal(4, Body.Count);
				Assert.Same(added[1], Body[1]);
				Undo();
				Assert.Equal(new object[] {m_call, m_action, m_note}, Body.ToArray());
				Redo();
				Assert.Equal(4, Body.Count);
				Redo();
				Assert.Equal(added, Body.ToArray());
			}
		}

		[Fact]
		public void RedoOfAMoveKeepsAFreeNoteAnchoredBesideTheMovedElement()
		{
			using (ElementView2 window = OpenDiagram())
			{
				Assert.True(window.HandleCommand(Commands.SequenceDiagramFreeNoteInsert));
				FreeNote free = (FreeNote)window.DiagramView.DiagramView.GetElements()[0];
				window.DiagramView.DiagramView.Add(window.DiagramView.GetMatchingElementUI(m_call));
				Assert.True(window.HandleCommand(Commands.SequenceDiagramFreeNoteSetAnchor));
				window.DiagramView.MoveFlowElements(m_diagram.Body.GetElementLocation(m_note) + m_note.TotalInsertionPositions, new ArrayList(new object[] {m_call}));
				Undo();
				Redo();

				Assert.True(Body.IndexOf(m_call) > Body.IndexOf(m_note));
				Assert.Same(m_call, free.Anchor);
				Assert.Equal(window.DiagramView.GetMatchingElementUI(m_call).DiagramRectangle.Top, window.DiagramView.GetMatchingElementUI(free).DiagramRectangle.Top);
				Undo();
				Assert.Same(m_call, Body[0]);
				Assert.Equal(window.DiagramView.GetMatchingElementUI(m_call).DiagramRectangle.Top, window.DiagramView.GetMatchingElementUI(free).DiagramRectangle.Top);
			}
		}
	}
}
