using System;
using System.Collections;
using System.Drawing;
using System.Reflection;
using System.Windows.Forms;
using Dalriza.SDB.Sequence;
using Dalriza.Tests.Shell;
using Microsoft.Win32;
using SequenceDiagramEditor;
using Xunit;

namespace Dalriza.Tests.Edit
{
	/// <summary>
	/// The main window's menus reach the diagram's add commands (the tool's key names the command).
	/// </summary>
	public class MenuTests : IDisposable
	{
		private readonly string m_keyPath = @"Software\Dalriza\Tests\" + Guid.NewGuid().ToString("N");

		public MenuTests()
		{
			ProgramDriver.StartWithANewModel(m_keyPath);
		}

		public void Dispose()
		{
			Registry.CurrentUser.DeleteSubKeyTree(m_keyPath, false);
		}

		[Fact]
		public void TheDiagramMenusActionToolInsertsAnActionAndCutFollowsTheViewsSelection()
		{
			ArrayList before = null;
			ArrayList after = null;
			bool cutEnabled = false;

			WithTheDiagramWindow(delegate(DiagramEditorForm window, ElementView2 view)
			{
				before = new ArrayList(view.MainDiagram.Diagram.Body.SubElements);
				ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, "DiagramMenu").ShowDropDown();
				ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, "SequenceDiagramAddAction").PerformClick();
				after = new ArrayList(view.MainDiagram.Diagram.Body.SubElements);
				cutEnabled = ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, "EditCut").Enabled;
			});

			Assert.Equal(before.Count + 1, after.Count);
			foreach (object element in before)
			{
				after.Remove(element);
			}
			Assert.IsType<ActionElement>(after[0]);
			Assert.True(cutEnabled, "the new action is selected in the view: Cut is enabled");
		}

		private static void Send(Control control, string handler, EventArgs e)
		{
			MethodInfo method = typeof(Control).GetMethod(handler, BindingFlags.Instance | BindingFlags.NonPublic);
			method.Invoke(control, new object[] {e});
		}

		/// <summary>Adds lifelines of the names to the diagram's header.</summary>
		private static void AddLifelines(EditContext diagram, params string[] names)
		{
			foreach (string name in names)
			{
				ObjectElement lifeline = new ObjectElement();
				lifeline.Name = name;
				diagram.AddHeaderElement(lifeline);
			}
		}

		/// <summary>
		/// Runs the program with a new model and calls the step once with its window and its diagram window, then closes it.
		/// </summary>
		private static void WithTheDiagramWindow(Action<DiagramEditorForm, ElementView2> step)
		{
			ProgramDriver.RunWithTheMainWindow(delegate(DiagramEditorForm window)
			{
				step(window, (ElementView2)window.ActiveMdiChild);
			});
		}


		/// <summary>Puts the action on a new lifeline of the diagram and selects it.</summary>
		private static void AddSelected(ElementView2 view, ActionElement action)
		{
			ObjectElement client = new ObjectElement();
			view.MainDiagram.Diagram.AddHeaderElement(client);
			action.Source = client;
			view.MainDiagram.Diagram.AddBodyElement(action);
			view.DiagramView.DiagramView.Select(view.DiagramView.GetMatchingElementUI(action));
		}

		/// <summary>
		/// Edit > Rename on the selected element, the text typed and Enter, then Edit > Undo: what the box showed,
		/// and what read gives after Enter and after the undo.
		/// </summary>
		private static string[] RenameThenUndo(DiagramEditorForm window, ElementView2 view, string typed, Func<string> read)
		{
			ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, "EditRename").PerformClick();
			TextBox editor = (TextBox)view.DiagramView.Controls[0];
			string shown = editor.Text;
			editor.Text = typed;
			Send(editor, "OnKeyDown", new KeyEventArgs(Keys.Return));
			string renamed = read();
			ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, "EditUndo").PerformClick();
			return new string[] {shown, renamed, read()};
		}

		[Fact]
		public void RenameEditsTheSelectedLifelinesNameInPlaceAndUndoPutsItBack()
		{
			ObjectElement client = new ObjectElement();
			client.Name = "Client";
			string[] texts = null;

			WithTheDiagramWindow(delegate(DiagramEditorForm window, ElementView2 view)
			{
				view.MainDiagram.Diagram.AddHeaderElement(client);
				view.DiagramView.DiagramView.Select(view.DiagramView.GetMatchingElementUI(client));
				texts = RenameThenUndo(window, view, "Customer", delegate { return client.Name; });
			});

			Assert.Equal(new string[] {"Client", "Customer", "Client"}, texts);
		}

		[Fact]
		public void WithTheDocumentationTipsToolCheckedThePointerOverALifelineShowsItsDocumentation()
		{
			ObjectElement client = new ObjectElement();
			client.Name = "Client";
			client.Documentation = "places the orders";
			string before = "";
			string after = null;
			bool afterUnchecking = true;

			WithTheDiagramWindow(delegate(DiagramEditorForm window, ElementView2 view)
			{
				view.MainDiagram.Diagram.AddHeaderElement(client);
				DiagramView2 diagram = view.DiagramView;
				Point head = diagram.ConvertLogicalToClient(diagram.GetMatchingElementUI(client).DiagramRectangle.Location);
				MouseEventArgs over = new MouseEventArgs(MouseButtons.None, 0, head.X + 5, head.Y + 5, 0);
				MouseEventArgs away = new MouseEventArgs(MouseButtons.None, 0, 5, diagram.Height - 5, 0);
				Send(diagram, "OnMouseMove", over);
				before = diagram.DataTipText;
				Send(diagram, "OnMouseMove", away);
				ToolStripMenuItem tool = ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, "ViewElementDocumentationTips");
				tool.PerformClick();
				Send(diagram, "OnMouseMove", over);
				after = diagram.DataTipText;
				Send(diagram, "OnMouseMove", away);
				tool.PerformClick();
				Send(diagram, "OnMouseMove", over);
				afterUnchecking = view.MainDiagram.Diagram.ShowDocumentationTips || tool.Checked || diagram.DataTipText != null;
			});

			Assert.Null(before);
			Assert.Equal("places the orders", after);
			Assert.False(afterUnchecking, "unchecking the tool turns the tips off");
		}

		[Fact]
		public void TheKeysMoveTheInsertionPointWhereTheDiagramMenusAddsGoInAndAnExtendToolSelectsWhatItPasses()
		{
			ArrayList order = null;
			ArrayList selected = null;

			WithTheDiagramWindow(delegate(DiagramEditorForm window, ElementView2 view)
			{
				EditContext diagram = view.MainDiagram.Diagram;
				ObjectElement client = new ObjectElement();
				ObjectElement server = new ObjectElement();
				diagram.AddHeaderElement(client);
				diagram.AddHeaderElement(server);
				CallMessage call = new CallMessage();
				call.Source = client;
				call.Destination = server;
				ActionElement action = new ActionElement();
				action.Source = server;
				diagram.AddBodyElement(call);
				diagram.AddBodyElement(action);
				Send(view.DiagramView, "OnKeyDown", new KeyEventArgs(Keys.End));
				Send(view.DiagramView, "OnKeyDown", new KeyEventArgs(Keys.Up));
				ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, "SequenceDiagramAddFlowNote").PerformClick();
				order = new ArrayList(diagram.Body.SubElements);
				ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, "EditIPMoveHomeExtend").PerformClick();
				selected = view.DiagramView.DiagramView.GetElements();
			});

			Assert.IsType<CallMessage>(order[0]);
			Assert.IsType<NoteElement2>(order[1]);
			Assert.IsType<ActionElement>(order[2]);
			Assert.Equal(new object[] {order[1], order[0]}, selected.ToArray());
		}

		[Fact]
		public void TheInputFormWithNothingSelectedAddsALifelineNamedAsTypedAndUndoTakesItOut()
		{
			bool typed = false;
			ArrayList added = null;
			int afterUndo = -1;

			ProgramDriver.RunCommand(delegate(DiagramEditorForm window)
			{
				ElementView2 view = (ElementView2)window.ActiveMdiChild;
				ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, "ViewInputForm").PerformClick();
				added = new ArrayList(view.MainDiagram.Diagram.Header.SubElements);
				ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, "EditUndo").PerformClick();
				afterUndo = view.MainDiagram.Diagram.Header.SubElements.Count;
			}, delegate(Form form)
			{
				ElementEditForm input = form as ElementEditForm;
				if ((input != null) && input.Visible && !typed)
				{
					typed = true;
					input.Controls.Find("mElementName", true)[0].Text = "Customer";
					((Button)input.AcceptButton).PerformClick();
					return true;
				}
				return false;
			});

			Assert.True(typed);
			Assert.Equal(1, added.Count);
			Assert.IsType<ObjectElement>(added[0]);
			Assert.Equal("Customer", ((ObjectElement)added[0]).Name);
			Assert.Equal(0, afterUndo);
		}

		[Fact]
		public void NextAndPreviousFreeNoteSelectTheFreeNotesInTurn()
		{
			ArrayList notes = new ArrayList();
			ArrayList selected = new ArrayList();

			WithTheDiagramWindow(delegate(DiagramEditorForm window, ElementView2 view)
			{
				foreach (string key in new string[] { "SequenceDiagramFreeNoteInsert", "SequenceDiagramAddAction", "SequenceDiagramFreeNoteInsert", "SequenceDiagramAddAction" })
				{
					ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, key).PerformClick();
					if (key == "SequenceDiagramFreeNoteInsert")
					{
						notes.Add(view.DiagramView.DiagramView.GetElements()[0]);
					}
				}
				foreach (string key in new string[] { "SequenceDiagramPreviousFreeNote", "SequenceDiagramPreviousFreeNote", "SequenceDiagramNextFreeNote" })
				{
					ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, key).PerformClick();
					selected.Add(view.DiagramView.DiagramView.GetElements()[0]);
				}
			});

			Assert.Equal(new object[] { notes[1], notes[0], notes[1] }, selected.ToArray());
		}

		[Fact]
		public void AnchorFreeNoteAnchorsTheSelectedNoteToTheOtherSelectedElementBesideItAndUndoTakesItBack()
		{
			FreeNote note = null;
			DiagramElement action = null;
			DiagramElement anchored = null;
			FreeNoteLayout layout = FreeNoteLayout.Automatic;
			int noteTop = -1;
			int actionTop = -2;

			WithTheDiagramWindow(delegate(DiagramEditorForm window, ElementView2 diagram)
			{
				DiagramView2 view = diagram.DiagramView;
				ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, "SequenceDiagramFreeNoteInsert").PerformClick();
				note = (FreeNote)view.DiagramView.GetElements()[0];
				ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, "SequenceDiagramAddAction").PerformClick();
				ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, "SequenceDiagramAddAction").PerformClick();
				action = (DiagramElement)view.DiagramView.GetElements()[0];
				view.DiagramView.Add(view.GetMatchingElementUI(note));
				ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, "SequenceDiagramFreeNoteSetAnchor").PerformClick();
				anchored = note.Anchor;
				layout = note.LayoutMode;
				noteTop = view.GetMatchingElementUI(note).DiagramRectangle.Top;
				actionTop = view.GetMatchingElementUI(action).DiagramRectangle.Top;
				ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, "EditUndo").PerformClick();
			});

			Assert.Same(action, anchored);
			Assert.Equal(FreeNoteLayout.FixedRelative, layout);
			Assert.Equal(actionTop, noteTop);
			Assert.Null(note.Anchor);
			Assert.Equal(FreeNoteLayout.Automatic, note.LayoutMode);
		}

		[Fact]
		public void TheInputFormsApplyAddsALifelineAndStaysOpenForTheNext()
		{
			bool typed = false;
			bool openAfterApply = false;
			ArrayList added = null;

			ProgramDriver.RunCommand(delegate(DiagramEditorForm window)
			{
				ElementView2 view = (ElementView2)window.ActiveMdiChild;
				ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, "ViewInputForm").PerformClick();
				added = new ArrayList(view.MainDiagram.Diagram.Header.SubElements);
			}, delegate(Form form)
			{
				ElementEditForm input = form as ElementEditForm;
				if ((input != null) && input.Visible && !typed)
				{
					typed = true;
					foreach (string name in new string[] { "Customer", "Shop" })
					{
						input.Controls.Find("mElementName", true)[0].Text = name;
						((Button)input.Controls.Find("IFCommit", true)[0]).PerformClick();
					}
					openAfterApply = input.Visible;
					((Button)input.CancelButton).PerformClick();
					return true;
				}
				return false;
			});

			Assert.True(openAfterApply);
			Assert.Equal(2, added.Count);
			Assert.Equal("Customer", ((ObjectElement)added[0]).Name);
			Assert.Equal("Shop", ((ObjectElement)added[1]).Name);
		}

		[Fact]
		public void TheLifelinePagesElementTypeButtonMakesTheClassifierOfTheLifelineItEditsAndTheTreeShowsIt()
		{
			bool asked = false;
			bool answered = false;
			ArrayList header = null;
			ClassDefinition made = null;
			string shown = null;
			bool box = false;

			ProgramDriver.RunCommand(delegate(DiagramEditorForm window)
			{
				ElementView2 view = (ElementView2)window.ActiveMdiChild;
				ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, "ViewInputForm").PerformClick();
				header = new ArrayList(view.MainDiagram.Diagram.Header.SubElements);
				foreach (ModelNode node in window.ModelObject.ChildNodes)
				{
					if (node is ClassDefinition)
					{
						made = (ClassDefinition)node;
					}
				}
				TreeNode root = window.ReportTreeView.Nodes[0];
				shown = (root.Nodes.Count > 0) ? root.Nodes[0].Text : null;
			}, delegate(Form form)
			{
				MessageOptionsDialog options = form as MessageOptionsDialog;
				if ((options != null) && options.Visible && !answered)
				{
					answered = true;
					options.SetName("Warehouse");
					((Button)options.AcceptButton).PerformClick();
					return true;
				}

				ElementEditForm input = form as ElementEditForm;
				if ((input != null) && input.Visible && !asked)
				{
					asked = true;
					input.BeginInvoke(new MethodInvoker(delegate
					{
						input.Controls.Find("mElementName", true)[0].Text = "Warehouse";
						((Button)input.Controls.Find("btnElementType", true)[0]).PerformClick();
						((Button)input.AcceptButton).PerformClick();
					}));
					return true;
				}
				if ((input != null) && input.Visible && answered && CloseErrorBox(input))
				{
					box = true;
					input.BeginInvoke(new MethodInvoker(((Button)input.CancelButton).PerformClick));
					return true;
				}
				return false;
			});

			Assert.True(answered);
			Assert.False(box, "no error box");
			Assert.Equal("Warehouse", made.Name);
			Assert.Equal(1, header.Count);
			Assert.Equal("Warehouse", ((ObjectElement)header[0]).Name);
			Assert.Same(made, ((ObjectElement)header[0]).Classifier);
			Assert.Equal("Warehouse", shown);
		}

		[Fact]
		public void TheInputFormShowsTheBlankPageForAnElementNoPageEdits()
		{
			object shown = null;

			ProgramDriver.RunCommand(delegate(DiagramEditorForm window)
			{
				ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, "SequenceDiagramAddSubDiagram").PerformClick();
				ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, "ViewInputForm").PerformClick();
			}, delegate(Form form)
			{
				ElementEditForm input = form as ElementEditForm;
				if ((input != null) && input.Visible && (shown == null))
				{
					shown = input.Page;
					((Button)input.AcceptButton).PerformClick();
					return true;
				}
				return false;
			});

			Assert.IsType<BlankEditorPanel>(shown);
		}

		private static int Dark(Bitmap bitmap, int left, int top, int right, int bottom)
		{
			int dark = 0;
			for (int x = left; x <= right; x++)
			{
				for (int y = top; y <= bottom; y++)
				{
					if (bitmap.GetPixel(x, y).GetBrightness() < 0.3f)
						dark++;
				}
			}
			return dark;
		}

		[Fact]
		public void EachMessageKindFromTheDiagramMenuIsDrawnAsItsKind()
		{
			string[] tools = new string[] {"SequenceDiagramAddCallMessage", "SequenceDiagramAddAsynchronousMessage",
				"SequenceDiagramAddReturnMessage", "SequenceDiagramAddCreateMessage", "SequenceDiagramAddDestroyMessage"};
			int[] line = new int[tools.Length];
			int[] head = new int[tools.Length];
			int[] cross = new int[tools.Length];
			int length = 0;

			WithTheDiagramWindow(delegate(DiagramEditorForm window, ElementView2 view)
			{
				AddLifelines(view.MainDiagram.Diagram, "Client", "Server");
				ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, "DiagramMenu").ShowDropDown();
				foreach (string tool in tools)
					ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, tool).PerformClick();
				view.DiagramView.DiagramView.Clear();
				Rectangle extent = view.DiagramView.DiagramExtent;
				using (Bitmap bitmap = new Bitmap(extent.Width, extent.Height))
				{
					using (Graphics graphics = Graphics.FromImage(bitmap))
						view.DiagramView.RenderDiagram(graphics);
					for (int i = 0; i < tools.Length; i++)
					{
						// the row of the line: its black pixels, those inside the arrow head, those right of the lifeline (a cross)
						Rectangle area = view.DiagramView.GetMatchingElementUI((DiagramElement)view.MainDiagram.Diagram.Body.SubElements[i]).DiagramRectangle;
						length = area.Width - 20;
						int y = area.Top;
						for (int row = area.Top; row <= area.Bottom; row++)
						{
							if (Dark(bitmap, area.Left + 10, row, area.Right - 10, row) > Dark(bitmap, area.Left + 10, y, area.Right - 10, y))
								y = row;
						}
						line[i] = Dark(bitmap, area.Left + 10, y, area.Right - 10, y);
						head[i] = Dark(bitmap, area.Right - 5, y - 1, area.Right - 3, y - 1) + Dark(bitmap, area.Right - 5, y + 1, area.Right - 3, y + 1);
						cross[i] = Dark(bitmap, area.Right + 2, y - 4, area.Right + 4, y + 4);
					}
				}
			});

			bool[] dashed = new bool[] {false, false, true, true, false};
			bool[] filledHead = new bool[] {true, false, false, false, false};
			bool[] crossed = new bool[] {false, false, false, false, true};
			for (int i = 0; i < tools.Length; i++)
			{
				Assert.True(dashed[i] == (line[i] < length * 3 / 4), tools[i] + ": dashed " + dashed[i] + " (" + line[i] + " of " + length + ")");
				Assert.True(filledHead[i] == (head[i] > 2), tools[i] + ": filled head " + filledHead[i] + " (" + head[i] + ")");
				Assert.True(crossed[i] == (cross[i] > 2), tools[i] + ": a cross at the lifeline " + crossed[i] + " (" + cross[i] + ")");
			}
		}

		/// <summary>
		/// The black pixels the diagram window paints in an element's area.
		/// </summary>
		private static int DarkIn(ElementView2 view, DiagramElement element)
		{
			Rectangle extent = view.DiagramView.DiagramExtent;
			Rectangle area = Rectangle.Intersect(extent, view.DiagramView.GetMatchingElementUI(element).DiagramRectangle);
			using (Bitmap bitmap = new Bitmap(extent.Width, extent.Height))
			{
				using (Graphics graphics = Graphics.FromImage(bitmap))
					view.DiagramView.RenderDiagram(graphics);
				return area.IsEmpty ? 0 : Dark(bitmap, area.Left, area.Top, area.Right - 1, area.Bottom - 1);
			}
		}

		[Fact]
		public void AMessagesAndAScenariosNameTypedInTheirPagesIsDrawnAndPrinted()
		{
			Form typedIn = null;
			int[] before = new int[2];
			int[] after = new int[2];
			ArrayList notes = null;

			ProgramDriver.RunCommand(delegate(DiagramEditorForm window)
			{
				ElementView2 view = (ElementView2)window.ActiveMdiChild;
				AddLifelines(view.MainDiagram.Diagram, "Client", "Server");
				string[] tools = new string[] {"SequenceDiagramAddMessage", "SequenceDiagramAddScenarioStart"};
				for (int i = 0; i < tools.Length; i++)
				{
					ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, tools[i]).PerformClick();
					DiagramElement added = (DiagramElement)view.MainDiagram.Diagram.Body.SubElements[i];
					before[i] = DarkIn(view, added);
					ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, "ViewInputForm").PerformClick();
					view.DiagramView.DiagramView.Clear();
					after[i] = DarkIn(view, added);
				}
				notes = view.DiagramView.BodyUI.GetBodies();
			}, delegate(Form form)
			{
				ElementEditForm input = form as ElementEditForm;
				if ((input != null) && input.Visible && (input != typedIn))
				{
					typedIn = input;
					if (input.Page is MessageEditPage)
						input.Controls.Find("TransitionNameEditor", true)[0].Text = "placeOrder";
					else
						((Control)typeof(DocumentedElementEditor).GetField("TitleEdit", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(input.Page)).Text = "Ordering";
					((Button)input.AcceptButton).PerformClick();
					return true;
				}
				return false;
			});

			Assert.True(after[0] > before[0] + 20, "the message's name is drawn (" + before[0] + ", then " + after[0] + " black pixels)");
			Assert.True(after[1] > before[1] + 20, "the scenario's title is drawn (" + before[1] + ", then " + after[1] + " black pixels)");
			Assert.Equal("Ordering", ((BodyDocumentationNote)notes[0]).Title);
		}

		[Fact]
		public void TheInputFormOfAFreeNoteIsTheNotePageAndTheTextTypedThereIsTheNotes()
		{
			object shown = null;
			FreeNote note = null;

			ProgramDriver.RunCommand(delegate(DiagramEditorForm window)
			{
				ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, "SequenceDiagramFreeNoteInsert").PerformClick();
				ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, "ViewInputForm").PerformClick();
				note = (FreeNote)((ElementView2)window.ActiveMdiChild).MainDiagram.Diagram.Body.SubElements[0];
			}, delegate(Form form)
			{
				ElementEditForm input = form as ElementEditForm;
				if ((input != null) && input.Visible && (shown == null))
				{
					shown = input.Page;
					foreach (Control control in input.Page.Controls)
					{
						if (control is TextBox)
						{
							control.Text = "cached";
						}
					}
					((Button)input.AcceptButton).PerformClick();
					return true;
				}
				return false;
			});

			Assert.IsType<NoteInputForm>(shown);
			Assert.Equal("cached", note.Text);
		}

		[Fact]
		public void ANewDiagramFromATemplateStartsWithCopiesOfItsLifelinesAndWithoutHeaderOnlyOfItsBody()
		{
			int dialogs = 0;
			EditContext template = null;
			ArrayList made = new ArrayList();

			ProgramDriver.RunCommand(delegate(DiagramEditorForm window)
			{
				template = ((ElementView2)window.ActiveMdiChild).MainDiagram.Diagram;
				ObjectElement client = new ObjectElement();
				client.Name = "Client";
				template.AddHeaderElement(client);
				ActionElement action = new ActionElement();
				action.Source = client;
				template.AddBodyElement(action);
				for (int i = 0; i < 2; i++)
				{
					ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, "FileNewSequenceDiagram").PerformClick();
					made.Add(((ElementView2)window.ActiveMdiChild).MainDiagram.Diagram);
				}
			}, delegate(Form form)
			{
				if (form.Visible && (form.Controls.Count > 0) && (form.Controls[0] is ListBox))
				{
					// the template chooser: the first diagram
					((ListBox)form.Controls[0]).SelectedIndex = 0;
					((Button)form.AcceptButton).PerformClick();
					return true;
				}

				NewItemDialog dialog = form as NewItemDialog;
				if ((dialog != null) && dialog.Visible && (dialog.Tag == null))
				{
					dialog.Tag = ++dialogs;
					dialog.BeginInvoke(new MethodInvoker(delegate
					{
						BindingFlags field = BindingFlags.NonPublic | BindingFlags.Instance;
						((Button)typeof(NewItemDialog).GetField("selectTemplateButton", field).GetValue(dialog)).PerformClick();
						((RadioButton)typeof(NewItemDialog).GetField("secondChoiceRadioButton", field).GetValue(dialog)).Checked = dialogs == 2;
						((Button)dialog.AcceptButton).PerformClick();
					}));
					return true;
				}
				return false;
			});

			Assert.Equal(2, dialogs);
			foreach (EditContext diagram in made)
			{
				Assert.NotSame(template, diagram);
				ObjectElement lifeline = (ObjectElement)diagram.Header.SubElements[0];
				Assert.NotSame(template.Header.SubElements[0], lifeline);
				Assert.Equal("Client", lifeline.Name);
			}
			Assert.Equal(0, ((EditContext)made[0]).Body.SubElements.Count);
			ActionElement copy = (ActionElement)((EditContext)made[1]).Body.SubElements[0];
			Assert.NotSame(template.Body.SubElements[0], copy);
			Assert.Same(((EditContext)made[1]).Header.SubElements[0], copy.Source);
		}

		/// <summary>
		/// Runs the program; in its main window adds the lifelines Client and Server and runs the steps, answering
		/// Change Element Type's chooser with "Return Message" and the page it opens with OK. True when the page was answered.
		/// </summary>
		private static bool WithTwoLifelinesAndChangeElementTypeAnswered(Action<DiagramEditorForm, ElementView2, EditContext> steps)
		{
			bool chosen = false;
			bool applied = false;

			ProgramDriver.RunCommand(delegate(DiagramEditorForm window)
			{
				ElementView2 view = (ElementView2)window.ActiveMdiChild;
				EditContext diagram = view.MainDiagram.Diagram;
				AddLifelines(diagram, "Client", "Server");
				steps(window, view, diagram);
			}, delegate(Form form)
			{
				if (form.Visible && !chosen && (form.Controls.Count > 0) && (form.Controls[0] is ListBox))
				{
					chosen = true;
					((ListBox)form.Controls[0]).SelectedItem = "Return Message";
					((Button)form.AcceptButton).PerformClick();
					return true;
				}

				ElementEditForm input = form as ElementEditForm;
				if ((input != null) && input.Visible && !applied)
				{
					applied = true;
					((Button)input.AcceptButton).PerformClick();
					return true;
				}
				return false;
			});
			return applied;
		}

		[Fact]
		public void ChangeElementTypeMakesTheSelectedCallAReturnOnTheSameLifelinesAndUndoTakesTheCallBack()
		{
			CallMessage call = new CallMessage();
			object changed = null;
			object undone = null;

			bool applied = WithTwoLifelinesAndChangeElementTypeAnswered(delegate(DiagramEditorForm window, ElementView2 view, EditContext diagram)
			{
				call.Source = (ElementData)diagram.Header.SubElements[0];
				call.Destination = (ElementData)diagram.Header.SubElements[1];
				diagram.AddBodyElement(call);
				view.DiagramView.DiagramView.Select(view.DiagramView.GetMatchingElementUI(call));
				ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, "DiagramChangeElementType").PerformClick();
				changed = diagram.Body.SubElements[0];
				ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, "EditUndo").PerformClick();
				undone = diagram.Body.SubElements[0];
			});

			Assert.True(applied);
			ReturnMessage reply = Assert.IsType<ReturnMessage>(changed);
			Assert.Same(call.Source, reply.Source);
			Assert.Same(call.Destination, reply.Destination);
			Assert.Same(call, undone);
		}

		[Fact]
		public void APanesCloseButtonClosesItAndTheViewMenuBringsItBack()
		{
			bool closed = false;
			bool shown = false;

			WithTheDiagramWindow(delegate(DiagramEditorForm window, ElementView2 active)
			{
				foreach (Control caption in window.ModelTreeView.Parent.Controls)
				{
					foreach (Control button in caption.Controls)
					{
						((Button)button).PerformClick();
					}
				}
				closed = !window.ModelTreeView.Visible;
				ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, "ViewDiagramExplorer").PerformClick();
				shown = window.ModelTreeView.Visible;
			});

			Assert.True(closed);
			Assert.True(shown);
		}

		[Fact]
		public void TheSubDiagramFromTheMenuSpansTheBodyAndAClickOnItSelectsIt()
		{
			Rectangle area = Rectangle.Empty;
			Rectangle body = Rectangle.Empty;
			ArrayList selected = null;
			object marker = null;

			WithTheDiagramWindow(delegate(DiagramEditorForm window, ElementView2 view)
			{
				AddLifelines(view.MainDiagram.Diagram, "Client", "Server");
				foreach (string tool in new string[] {"SequenceDiagramAddCallMessage", "SequenceDiagramAddSubDiagram", "SequenceDiagramAddCallMessage"})
					ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, tool).PerformClick();
				marker = view.MainDiagram.Diagram.Body.SubElements[1];
				area = view.DiagramView.GetMatchingElementUI((DiagramElement)marker).DiagramRectangle;
				body = view.DiagramView.BodyUI.DiagramRectangle;
				Point point = view.DiagramView.ConvertLogicalToClient(new Point(area.Left + 5, area.Top + area.Height / 2));
				typeof(Control).GetMethod("OnMouseDown", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(view.DiagramView,
					new object[] {new MouseEventArgs(MouseButtons.Left, 1, point.X, point.Y, 0)});
				selected = view.DiagramView.DiagramView.GetElements();
			});

			Assert.True(area.Height > 0 && area.Left <= body.Left + 20 && area.Right >= body.Right - 20, "the marker spans the body: " + area + " in " + body);
			Assert.Equal(new object[] {marker}, selected.ToArray());
		}

		/// <summary>
		/// Closes the error box a page shows over its input form (the box's owner); false when there is none.
		/// </summary>
		private static bool CloseErrorBox(Form input)
		{
			foreach (Form box in input.OwnedForms)
			{
				if (box.DialogResult == DialogResult.None)
				{
					box.Close();
					return true;
				}
			}
			return false;
		}

		[Fact]
		public void OKOnATimersPageKeepsTheNameTypedWithNoErrorBox()
		{
			Form typedIn = null;
			bool box = false;
			TimerSet timer = null;

			ProgramDriver.RunCommand(delegate(DiagramEditorForm window)
			{
				ElementView2 view = (ElementView2)window.ActiveMdiChild;
				ObjectElement lifeline = new ObjectElement();
				lifeline.Name = "Client";
				view.MainDiagram.Diagram.AddHeaderElement(lifeline);
				ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, "SequenceDiagramAddTimerStart").PerformClick();
				ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, "ViewInputForm").PerformClick();
				timer = (TimerSet)view.MainDiagram.Diagram.Body.SubElements[0];
			}, delegate(Form form)
			{
				ElementEditForm input = form as ElementEditForm;
				if ((input != null) && input.Visible)
				{
					if (typedIn == null)
					{
						// clicked later: an error box waits inside the click
						typedIn = input;
						input.Controls.Find("nameComboEditor", true)[0].Text = "timeout";
						input.BeginInvoke(new MethodInvoker(((Button)input.AcceptButton).PerformClick));
					}
					else if (CloseErrorBox(input))
					{
						box = true;
						input.BeginInvoke(new MethodInvoker(((Button)input.CancelButton).PerformClick));
					}
					return true;
				}
				return false;
			});

			Assert.False(box, "no error box");
			Assert.Equal("timeout", timer.Name);
		}

		[Fact]
		public void ARefusedLifelineOrTimerEditIsUndoneInTheDiagramOnCancel()
		{
			ArrayList typedIn = new ArrayList();
			int boxes = 0;
			int[] before = new int[2];
			int[] after = new int[2];

			ProgramDriver.RunCommand(delegate(DiagramEditorForm window)
			{
				ElementView2 view = (ElementView2)window.ActiveMdiChild;
				ObjectElement client = new ObjectElement();
				client.Name = "Client";
				view.MainDiagram.Diagram.AddHeaderElement(client);
				ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, "SequenceDiagramAddTimerStart").PerformClick();
				DiagramElement[] edited = new DiagramElement[] {client, (DiagramElement)view.MainDiagram.Diagram.Body.SubElements[0]};
				for (int i = 0; i < edited.Length; i++)
				{
					view.DiagramView.DiagramView.Clear();
					before[i] = DarkIn(view, edited[i]);
					view.DiagramView.DiagramView.Select(view.DiagramView.GetMatchingElementUI(edited[i]));
					ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, "ViewInputForm").PerformClick();
					view.DiagramView.DiagramView.Clear();
					after[i] = DarkIn(view, edited[i]);
				}
			}, delegate(Form form)
			{
				ElementEditForm input = form as ElementEditForm;
				if ((input != null) && input.Visible)
				{
					if (!typedIn.Contains(input))
					{
						// an empty lifeline name, a timer on no lifeline: both refused with an error box
						typedIn.Add(input);
						input.Controls.Find(input.Page is TimerEditPanel ? "sourceComboEditor" : "mElementName", true)[0].Text = input.Page is TimerEditPanel ? "Nobody" : "";
						input.BeginInvoke(new MethodInvoker(((Button)input.AcceptButton).PerformClick));
					}
					else if (CloseErrorBox(input))
					{
						boxes++;
					}
					else if (boxes == typedIn.Count)
					{
						((Button)input.CancelButton).PerformClick();
					}
					return true;
				}
				return false;
			});

			Assert.Equal(2, boxes);
			Assert.True(before[0] > 0 && after[0] == before[0], "the lifeline's name is shown again (" + before[0] + ", then " + after[0] + " black pixels)");
			Assert.True(before[1] > 0 && after[1] == before[1], "the timer is shown on its lifeline again (" + before[1] + ", then " + after[1] + " black pixels)");
		}

		[Fact]
		public void ALifelinesPageOffersTheClassifiersWithItsOwnChosenAndItsHeadShowsTheClassifier()
		{
			int offered = 0;
			string chosen = null;
			int shown = 0;
			int hidden = 0;

			ProgramDriver.RunCommand(delegate(DiagramEditorForm window)
			{
				ElementView2 view = (ElementView2)window.ActiveMdiChild;
				ClassDefinition shop = new ClassDefinition("Shop");
				window.ModelObject.AddChildNode(shop);
				ObjectElement client = new ObjectElement();
				client.Name = "Client";
				client.Classifier = shop;
				view.MainDiagram.Diagram.AddHeaderElement(client);
				view.DiagramView.DiagramView.Select(view.DiagramView.GetMatchingElementUI(client));
				ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, "ViewInputForm").PerformClick();
				view.DiagramView.DiagramView.Clear();
				shown = DarkIn(view, client);
				client.DisplayClassifierName = false;
				hidden = DarkIn(view, client);
			}, delegate(Form form)
			{
				ElementEditForm input = form as ElementEditForm;
				if ((input != null) && input.Visible && (chosen == null))
				{
					ComboBox types = (ComboBox)input.Controls.Find("mElementType", true)[0];
					offered = types.Items.Count;
					chosen = types.Text;
					((Button)input.CancelButton).PerformClick();
					return true;
				}
				return false;
			});

			Assert.Equal(2, offered); // none, Shop
			Assert.Equal("Shop", chosen);
			Assert.True(shown > hidden + 20, "the head shows the classifier's name (" + shown + " black pixels, " + hidden + " without it)");
		}

		private static void Mouse(Control control, string handler, Point point)
		{
			typeof(Control).GetMethod(handler, BindingFlags.Instance | BindingFlags.NonPublic).Invoke(control,
				new object[] {new MouseEventArgs(MouseButtons.Left, 1, point.X, point.Y, 0)});
		}

		[Fact]
		public void FreeNotesFromTheMenuStandApartAClickPicksEachAndADragMovesOneThereUndoably()
		{
			ArrayList notes = new ArrayList();
			ArrayList boxes = new ArrayList();
			ArrayList picked = new ArrayList();
			Rectangle dropped = Rectangle.Empty;
			Rectangle undone = Rectangle.Empty;

			WithTheDiagramWindow(delegate(DiagramEditorForm window, ElementView2 diagram)
			{
				DiagramView2 view = diagram.DiagramView;
				for (int i = 0; i < 3; i++)
				{
					ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, "SequenceDiagramFreeNoteInsert").PerformClick();
					notes.Add(view.DiagramView.GetElements()[0]);
					((FreeNote)notes[i]).Text = "note to read " + i;
				}
				foreach (FreeNote note in notes)
				{
					Rectangle box = view.GetMatchingElementUI(note).DiagramRectangle;
					boxes.Add(box);
					Mouse(view, "OnMouseDown", view.ConvertLogicalToClient(new Point(box.Left + box.Width / 2, box.Top + box.Height / 2)));
					Mouse(view, "OnMouseUp", view.ConvertLogicalToClient(new Point(box.Left + box.Width / 2, box.Top + box.Height / 2)));
					picked.Add(view.DiagramView.GetElements()[0]);
				}
				Point from = view.ConvertLogicalToClient(new Point(((Rectangle)boxes[0]).Left + 5, ((Rectangle)boxes[0]).Top + 5));
				Mouse(view, "OnMouseDown", from);
				Mouse(view, "OnMouseMove", new Point(from.X - 10, from.Y + 10));
				Mouse(view, "OnMouseMove", new Point(from.X - 150, from.Y + 120));
				Mouse(view, "OnMouseUp", new Point(from.X - 150, from.Y + 120));
				dropped = view.GetMatchingElementUI((FreeNote)notes[0]).DiagramRectangle;
				ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, "EditUndo").PerformClick();
				undone = view.GetMatchingElementUI((FreeNote)notes[0]).DiagramRectangle;
			});

			Assert.False(((Rectangle)boxes[0]).IntersectsWith((Rectangle)boxes[1]) || ((Rectangle)boxes[1]).IntersectsWith((Rectangle)boxes[2])
				|| ((Rectangle)boxes[0]).IntersectsWith((Rectangle)boxes[2]), "the notes stand apart: " + boxes[0] + boxes[1] + boxes[2]);
			Assert.Equal(notes.ToArray(), picked.ToArray());
			Rectangle moved = (Rectangle)boxes[0];
			moved.Offset(-150, 120);
			Assert.Equal(moved, dropped);
			Assert.Equal(boxes[0], undone);
		}

		[Fact]
		public void AnInnerBlocksBraceStandsBesideItsOuterOneOnTheirLifeline()
		{
			Rectangle outer = Rectangle.Empty;
			Rectangle inner = Rectangle.Empty;

			WithTheDiagramWindow(delegate(DiagramEditorForm window, ElementView2 view)
			{
				ObjectElement client = new ObjectElement();
				client.Name = "Client";
				view.MainDiagram.Diagram.AddHeaderElement(client);
				foreach (string tool in new string[] {"SequenceDiagramAddBlock", "SequenceDiagramAddBlock", "SequenceDiagramAddBlockEnd", "SequenceDiagramAddBlockEnd"})
					ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, tool).PerformClick();
				ArrayList body = view.MainDiagram.Diagram.Body.SubElements;
				Lifeline2 lifeline = view.DiagramView.BodyUI.FindLifeline(client);
				outer = lifeline.GetReservedSegment(true, view.DiagramView.GetMatchingElementUI((DiagramElement)body[0]));
				inner = lifeline.GetReservedSegment(true, view.DiagramView.GetMatchingElementUI((DiagramElement)body[1]));
			});

			Assert.NotEqual(Rectangle.Empty, outer);
			Assert.True(inner.Left >= outer.Right, "the inner brace stands beside the outer one: " + inner + " beside " + outer);
		}

		[Fact]
		public void AfterAClickOnAnActionShiftDownTwiceSelectsTheTwoActionsAfterIt()
		{
			ArrayList actions = new ArrayList();
			ArrayList selected = null;

			WithTheDiagramWindow(delegate(DiagramEditorForm window, ElementView2 view)
			{
				ObjectElement client = new ObjectElement();
				view.MainDiagram.Diagram.AddHeaderElement(client);
				for (int index = 0; index < 4; index++)
				{
					ActionElement action = new ActionElement();
					action.Source = client;
					view.MainDiagram.Diagram.AddBodyElement(action);
					actions.Add(action);
				}
				Rectangle area = view.DiagramView.GetMatchingElementUI((DiagramElement)actions[1]).DiagramRectangle;
				Point click = view.DiagramView.ConvertLogicalToClient(new Point(area.Left + area.Width / 2, area.Top + area.Height / 2));
				Send(view.DiagramView, "OnMouseDown", new MouseEventArgs(MouseButtons.Left, 1, click.X, click.Y, 0));
				Send(view.DiagramView, "OnMouseUp", new MouseEventArgs(MouseButtons.Left, 1, click.X, click.Y, 0));
				Send(view.DiagramView, "OnKeyDown", new KeyEventArgs(Keys.Down | Keys.Shift));
				Send(view.DiagramView, "OnKeyDown", new KeyEventArgs(Keys.Down | Keys.Shift));
				selected = view.DiagramView.DiagramView.GetElements();
			});

			Assert.Equal(new object[] {actions[1], actions[2], actions[3]}, selected.ToArray());
		}

		[Fact]
		public void TheDeleteKeyDeletesTheSelectedElementButNotWhileANameIsEditedInPlace()
		{
			ActionElement action = new ActionElement();
			ArrayList whileEdited = null;
			ArrayList afterDelete = null;

			WithTheDiagramWindow(delegate(DiagramEditorForm window, ElementView2 view)
			{
				AddSelected(view, action);
				// the key as the program gets it: the router's key filter (the window active), the control's parents, the control
				ProgramDriver.MarkActive(window);
				Action<Control> delete = delegate(Control control)
				{
					Message key = Message.Create(control.Handle, 0x100, new IntPtr((int)Keys.Delete), IntPtr.Zero);
					if (!((IMessageFilter)CommandRouter.GetInstance()).PreFilterMessage(ref key) && !control.PreProcessMessage(ref key))
						typeof(Control).GetMethod("WndProc", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(control, new object[] {key});
				};
				ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, "EditRename").PerformClick();
				TextBox editor = (TextBox)view.DiagramView.Controls[0];
				delete(editor);
				whileEdited = new ArrayList(view.MainDiagram.Diagram.Body.SubElements);
				Send(editor, "OnKeyDown", new KeyEventArgs(Keys.Escape));
				window.ModelTreeView.SetActiveNode(window.ModelObject.ChildNodes[0], true);
				window.ModelTreeView.Focus();
				ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, "EditRename").PerformClick();
				foreach (Control nameEditor in window.ModelTreeView.Controls)
				{
					delete(nameEditor);
				}
				window.ModelTreeView.SelectedNode.EndEdit(true);
				whileEdited.AddRange(view.MainDiagram.Diagram.Body.SubElements);
				delete(view.DiagramView);
				afterDelete = new ArrayList(view.MainDiagram.Diagram.Body.SubElements);
			});

			Assert.Equal(new object[] {action, action}, whileEdited.ToArray());
			Assert.Empty(afterDelete);
		}

		[Fact]
		public void ADocumentationTipGoesWhenItsTabIsLeftForAnotherAndStaysAway()
		{
			string shown = null;
			string afterSwitch = "";
			string movedOver = "";

			WithTheDiagramWindow(delegate(DiagramEditorForm window, ElementView2 view)
			{
				ObjectElement client = new ObjectElement();
				client.Name = "Client";
				client.Documentation = "places the orders";
				view.MainDiagram.Diagram.AddHeaderElement(client);
				ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, "ViewElementDocumentationTips").PerformClick();
				DiagramView2 diagram = view.DiagramView;
				Point head = diagram.ConvertLogicalToClient(diagram.GetMatchingElementUI(client).DiagramRectangle.Location);
				MouseEventArgs over = new MouseEventArgs(MouseButtons.None, 0, head.X + 5, head.Y + 5, 0);
				diagram.Focus();
				Send(diagram, "OnMouseMove", over);
				shown = diagram.DataTipText;

				ActionItem other = new ActionItem("Billing");
				window.ModelObject.AddChildNode(other);
				window.ModelObject.FireUpdateEvent(null, Dalriza.SDB.ModelUpdateEventType.StructuralChange, 0);
				window.ModelTreeView.SetActiveNode(other, true);
				ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, "FileOpenItem").PerformClick();
				afterSwitch = diagram.DataTipText;
				Send(diagram, "OnMouseMove", new MouseEventArgs(MouseButtons.None, 0, head.X + 6, head.Y + 6, 0));
				movedOver = diagram.DataTipText;
			});

			Assert.Equal("places the orders", shown);
			Assert.Null(afterSwitch);
			Assert.Null(movedOver);
		}

		[Fact]
		public void AnEmptyFreeNoteFromTheMenuMovesWhenDraggedByItsMiddle()
		{
			Rectangle box = Rectangle.Empty;
			Rectangle dropped = Rectangle.Empty;

			WithTheDiagramWindow(delegate(DiagramEditorForm window, ElementView2 view)
			{
				DiagramView2 diagram = view.DiagramView;
				ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, "SequenceDiagramFreeNoteInsert").PerformClick();
				FreeNote note = (FreeNote)diagram.DiagramView.GetElements()[0];
				box = diagram.GetMatchingElementUI(note).DiagramRectangle;
				Point from = diagram.ConvertLogicalToClient(new Point(box.Left + box.Width / 2, box.Top + box.Height / 2));
				Mouse(diagram, "OnMouseDown", from);
				Mouse(diagram, "OnMouseMove", new Point(from.X - 10, from.Y + 10));
				Mouse(diagram, "OnMouseMove", new Point(from.X - 100, from.Y + 80));
				Mouse(diagram, "OnMouseUp", new Point(from.X - 100, from.Y + 80));
				dropped = diagram.GetMatchingElementUI(note).DiagramRectangle;
			});

			box.Offset(-100, 80);
			Assert.Equal(box, dropped);
		}

		[Fact]
		public void ADraggedFreeNoteAnchoredStandsBesideItsAnchorAndStaysThereWhenTheAnchorIsDeleted()
		{
			Rectangle box = Rectangle.Empty;
			Rectangle anchored = Rectangle.Empty;
			Rectangle left = Rectangle.Empty;
			FreeNoteLayout layout = FreeNoteLayout.Automatic;

			WithTheDiagramWindow(delegate(DiagramEditorForm window, ElementView2 view)
			{
				DiagramView2 diagram = view.DiagramView;
				ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, "SequenceDiagramFreeNoteInsert").PerformClick();
				FreeNote note = (FreeNote)diagram.DiagramView.GetElements()[0];
				box = diagram.GetMatchingElementUI(note).DiagramRectangle;
				Point from = diagram.ConvertLogicalToClient(new Point(box.Left + 2, box.Top + 2));
				Mouse(diagram, "OnMouseDown", from);
				Mouse(diagram, "OnMouseMove", new Point(from.X - 10, from.Y + 10));
				Mouse(diagram, "OnMouseMove", new Point(from.X - 150, from.Y + 120));
				Mouse(diagram, "OnMouseUp", new Point(from.X - 150, from.Y + 120));
				ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, "SequenceDiagramAddAction").PerformClick();
				ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, "SequenceDiagramAddAction").PerformClick();
				DiagramElement action = (DiagramElement)diagram.DiagramView.GetElements()[0];
				diagram.DiagramView.Add(diagram.GetMatchingElementUI(note));
				ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, "SequenceDiagramFreeNoteSetAnchor").PerformClick();
				anchored = diagram.GetMatchingElementUI(note).DiagramRectangle;
				diagram.DiagramView.Select(diagram.GetMatchingElementUI(action));
				ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, "EditDelete").PerformClick();
				left = diagram.GetMatchingElementUI(note).DiagramRectangle;
				layout = note.LayoutMode;
			});

			Assert.Equal(box.Left, anchored.Left);
			Assert.Equal(FreeNoteLayout.FixedAbsolute, layout);
			Assert.Equal(anchored, left);
		}

		[Fact]
		public void ACtrlDragOfAFreeNotePutsACopyWhereItIsDroppedAndLeavesTheNoteUndoably()
		{
			FreeNote note = null;
			Rectangle box = Rectangle.Empty;
			Rectangle stays = Rectangle.Empty;
			Rectangle copied = Rectangle.Empty;
			ArrayList after = null;
			ArrayList undone = null;

			WithTheDiagramWindow(delegate(DiagramEditorForm window, ElementView2 view)
			{
				DiagramView2 diagram = view.DiagramView;
				ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, "SequenceDiagramFreeNoteInsert").PerformClick();
				note = (FreeNote)diagram.DiagramView.GetElements()[0];
				note.Text = "note to copy";
				box = diagram.GetMatchingElementUI(note).DiagramRectangle;
				Point from = diagram.ConvertLogicalToClient(new Point(box.Left + 5, box.Top + 5));
				MouseTests.HoldCtrl(true);
				try
				{
					Mouse(diagram, "OnMouseDown", from);
					Mouse(diagram, "OnMouseMove", new Point(from.X - 10, from.Y + 10));
					Mouse(diagram, "OnMouseMove", new Point(from.X - 150, from.Y + 120));
					Mouse(diagram, "OnMouseUp", new Point(from.X - 150, from.Y + 120));
				}
				finally
				{
					MouseTests.HoldCtrl(false);
				}
				after = new ArrayList(view.MainDiagram.Diagram.Body.SubElements);
				stays = diagram.GetMatchingElementUI(note).DiagramRectangle;
				copied = diagram.GetMatchingElementUI((DiagramElement)after[after.Count - 1]).DiagramRectangle;
				ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, "EditUndo").PerformClick();
				undone = new ArrayList(view.MainDiagram.Diagram.Body.SubElements);
			});

			Assert.Equal(2, after.Count);
			Assert.Equal("note to copy", ((FreeNote)after[1]).Text);
			Assert.Equal(box, stays);
			box.Offset(-150, 120);
			Assert.Equal(box, copied);
			Assert.Equal(new object[] {note}, undone.ToArray());
		}

		/// <summary>
		/// Ctrl held: X, C, V, Z, Y and A on the box, each as the program gets it: the router's key filter (the window
		/// active), then the box's parents; adds whether each was taken.
		/// </summary>
		internal static void PressTextKeys(Control box, ArrayList handled)
		{
			foreach (Keys letter in new Keys[] {Keys.X, Keys.C, Keys.V, Keys.Z, Keys.Y, Keys.A})
			{
				Message key = Message.Create(box.Handle, 0x100, new IntPtr((int)letter), IntPtr.Zero);
				handled.Add(((IMessageFilter)CommandRouter.GetInstance()).PreFilterMessage(ref key) || box.PreProcessMessage(ref key));
			}
		}

		[Fact]
		public void CtrlXCVZYAndAInANameEditedInPlaceAreTheNameBoxsNotEditCutCopyPasteUndoRedoAndSelectAll()
		{
			ActionElement action = new ActionElement();
			ArrayList handled = new ArrayList();
			ArrayList afterKeys = null;
			int cut = -1;

			WithTheDiagramWindow(delegate(DiagramEditorForm window, ElementView2 view)
			{
				AddSelected(view, action);
				ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, "EditCopy").PerformClick();
				ProgramDriver.MarkActive(window);
				MouseTests.HoldCtrl(true);
				try
				{
					ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, "EditRename").PerformClick();
					PressTextKeys(view.DiagramView.Controls[0], handled);
					Send(view.DiagramView.Controls[0], "OnKeyDown", new KeyEventArgs(Keys.Escape));
					window.ModelTreeView.SetActiveNode(window.ModelObject.ChildNodes[0], true);
					window.ModelTreeView.Focus();
					ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, "EditRename").PerformClick();
					foreach (Control nameBox in window.ModelTreeView.Controls)
					{
						if (nameBox is TextBoxBase)
						{
							PressTextKeys(nameBox, handled);
						}
					}
					window.ModelTreeView.SelectedNode.EndEdit(true);
					// the Name box of a classifier's editor, a tab of its own
					ClassDefinition classifier = new ClassDefinition("Server");
					window.ModelObject.AddChildNode(classifier);
					window.SelectFindObject(classifier, null);
					PressTextKeys((Control)typeof(ModelElementForm).GetField("m_txtName", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(window.ActiveMdiChild), handled);
					Control timers = (Control)typeof(ModelElementForm).GetField("m_fmrOverviewTab", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(window.ActiveMdiChild);
					PressTextKeys((Control)typeof(ClassifierTimersPage).GetField("m_txtTimers", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(timers), handled);
				}
				finally
				{
					MouseTests.HoldCtrl(false);
				}
				afterKeys = new ArrayList(view.MainDiagram.Diagram.Body.SubElements);
				cut = view.DiagramView.CutElements.Count;
			});

			Assert.Equal(new bool[24], (bool[])handled.ToArray(typeof(bool)));
			Assert.Equal(new object[] {action}, afterKeys.ToArray());
			Assert.Equal(0, cut);
		}

		[Fact]
		public void DeleteAndCtrlXInATreeAreTheTreesAndATreeNodeEnablesRenameButNotDeleteCutOrCopy()
		{
			ActionElement action = new ActionElement();
			ArrayList afterDelete = null;
			ArrayList enabled = new ArrayList();
			bool cutHandled = true;
			int cut = -1;

			WithTheDiagramWindow(delegate(DiagramEditorForm window, ElementView2 view)
			{
				AddSelected(view, action);
				window.ModelTreeView.SetActiveNode(window.ModelObject.ChildNodes[0], true);
				window.ModelTreeView.Focus();
				Message key = Message.Create(window.ModelTreeView.Handle, 0x100, new IntPtr((int)Keys.Delete), IntPtr.Zero);
				window.ModelTreeView.PreProcessMessage(ref key);
				// Ctrl+X as the program gets it: the router's key filter (the window active), then the tree's parents
				ProgramDriver.MarkActive(window);
				MouseTests.HoldCtrl(true);
				try
				{
					key = Message.Create(window.ModelTreeView.Handle, 0x100, new IntPtr((int)Keys.X), IntPtr.Zero);
					cutHandled = ((IMessageFilter)CommandRouter.GetInstance()).PreFilterMessage(ref key) || window.ModelTreeView.PreProcessMessage(ref key);
				}
				finally
				{
					MouseTests.HoldCtrl(false);
				}
				afterDelete = new ArrayList(view.MainDiagram.Diagram.Body.SubElements);
				cut = view.DiagramView.CutElements.Count;
				view.DiagramView.DiagramView.Clear();
				foreach (string tool in new string[] {"EditRename", "EditDelete", "EditCut", "EditCopy"})
				{
					enabled.Add(ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, tool).Enabled);
				}
			});

			Assert.Equal(new object[] {action}, afterDelete.ToArray());
			Assert.False(cutHandled, "Ctrl+X in the tree is not Edit > Cut");
			Assert.Equal(0, cut);
			Assert.Equal(new object[] {true, false, false, false}, enabled.ToArray());
		}

		[Fact]
		public void AfterUndoRenameStaysEnabledForTheDiagramStillSelectedInTheTree()
		{
			ArrayList afterUndo = null;
			bool renameEnabled = false;
			bool cutEnabled = true;

			WithTheDiagramWindow(delegate(DiagramEditorForm window, ElementView2 view)
			{
				view.MainDiagram.Diagram.AddHeaderElement(new ObjectElement());
				ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, "DiagramMenu").ShowDropDown();
				ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, "SequenceDiagramAddAction").PerformClick();
				// the Classifiers tree's root selected before the diagram in the Diagrams tree: the diagram is the selected node
				window.ReportTreeView.SelectedNode = window.ReportTreeView.Nodes[0];
				window.ModelTreeView.SetActiveNode(window.ModelObject.ChildNodes[0], true);
				ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, "EditUndo").PerformClick();
				afterUndo = new ArrayList(view.MainDiagram.Diagram.Body.SubElements);
				renameEnabled = ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, "EditRename").Enabled;
				cutEnabled = ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, "EditCut").Enabled;
			});

			Assert.Empty(afterUndo);
			Assert.True(renameEnabled, "the diagram is still selected in the Diagrams tree: Rename stays enabled");
			Assert.False(cutEnabled, "no element is selected any more: Cut is not enabled");
		}

		[Fact]
		public void AFreeNoteBeforeItsAnchorStandsBesideItAsLaidOutAndAfterUndoOfItsDeletion()
		{
			ArrayList order = null;
			int[] tops = new int[4];

			WithTheDiagramWindow(delegate(DiagramEditorForm window, ElementView2 view)
			{
				DiagramView2 diagram = view.DiagramView;
				view.MainDiagram.Diagram.AddHeaderElement(new ObjectElement());
				ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, "SequenceDiagramFreeNoteInsert").PerformClick();
				FreeNote note = (FreeNote)diagram.DiagramView.GetElements()[0];
				ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, "SequenceDiagramAddAction").PerformClick();
				DiagramElement action = (DiagramElement)diagram.DiagramView.GetElements()[0];
				diagram.DiagramView.Add(diagram.GetMatchingElementUI(note));
				ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, "SequenceDiagramFreeNoteSetAnchor").PerformClick();
				order = new ArrayList(view.MainDiagram.Diagram.Body.SubElements);
				tops[0] = diagram.GetMatchingElementUI(note).DiagramRectangle.Top;
				tops[1] = diagram.GetMatchingElementUI(action).DiagramRectangle.Top;
				diagram.DiagramView.Select(diagram.GetMatchingElementUI(action));
				ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, "EditDelete").PerformClick();
				ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, "EditUndo").PerformClick();
				tops[2] = diagram.GetMatchingElementUI(note).DiagramRectangle.Top;
				tops[3] = diagram.GetMatchingElementUI(action).DiagramRectangle.Top;
			});

			Assert.IsType<FreeNote>(order[0]);
			Assert.Equal(tops[1], tops[0]);
			Assert.Equal(tops[3], tops[2]);
		}

		[Fact]
		public void ChangeElementTypeOfAFreeNotesAnchorAnchorsTheNoteToTheNewElementAndUndoToTheOldOne()
		{
			CallMessage call = new CallMessage();
			FreeNote note = null;
			object changed = null;
			object anchored = null;
			object undone = null;

			bool applied = WithTwoLifelinesAndChangeElementTypeAnswered(delegate(DiagramEditorForm window, ElementView2 view, EditContext diagram)
			{
				call.Source = (ElementData)diagram.Header.SubElements[0];
				call.Destination = (ElementData)diagram.Header.SubElements[1];
				ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, "SequenceDiagramFreeNoteInsert").PerformClick();
				note = (FreeNote)view.DiagramView.DiagramView.GetElements()[0];
				diagram.AddBodyElement(call);
				view.DiagramView.DiagramView.Select(view.DiagramView.GetMatchingElementUI(note));
				view.DiagramView.DiagramView.Add(view.DiagramView.GetMatchingElementUI(call));
				ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, "SequenceDiagramFreeNoteSetAnchor").PerformClick();
				view.DiagramView.DiagramView.Select(view.DiagramView.GetMatchingElementUI(call));
				ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, "DiagramChangeElementType").PerformClick();
				changed = diagram.Body.SubElements[1];
				anchored = note.Anchor;
				ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, "EditUndo").PerformClick();
				undone = note.Anchor;
			});

			Assert.True(applied);
			Assert.IsType<ReturnMessage>(changed);
			Assert.Same(changed, anchored);
			Assert.Same(call, undone);
		}

		[Fact]
		public void RenameOfABlockEditsTheTextItShowsAndUndoPutsItBack()
		{
			string[] texts = null;

			WithTheDiagramWindow(delegate(DiagramEditorForm window, ElementView2 view)
			{
				AddLifelines(view.MainDiagram.Diagram, "Client");
				ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, "SequenceDiagramAddBlock").PerformClick();
				BlockStart block = (BlockStart)view.DiagramView.DiagramView.GetElements()[0];
				block.Text = "loop";
				texts = RenameThenUndo(window, view, "retry", delegate { return block.Text; });
			});

			Assert.Equal(new string[] {"loop", "retry", "loop"}, texts);
		}

		[Fact]
		public void RenameOfASteadyStateEditsTheTextItsDoubleBarShows()
		{
			string[] texts = null;
			string shown = null;

			WithTheDiagramWindow(delegate(DiagramEditorForm window, ElementView2 view)
			{
				AddLifelines(view.MainDiagram.Diagram, "Client");
				ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, "SequenceDiagramAddSteadyState").PerformClick();
				BarElement bar = (BarElement)view.DiagramView.DiagramView.GetElements()[0];
				texts = RenameThenUndo(window, view, "idle wait", delegate { return bar.Text; });
				ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, "EditRedo").PerformClick();
				object content = typeof(DoubleBarElementView).GetField("m_guideContent", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(view.DiagramView.GetMatchingElementUI(bar));
				shown = ((ContentRenderer)content).Text;
			});

			Assert.Equal(new string[] {"", "idle wait", ""}, texts);
			Assert.Equal("idle wait", shown);
		}

		[Fact]
		public void CtrlASelectsAllTheDiagramsElements()
		{
			ActionElement first = new ActionElement();
			ActionElement second = new ActionElement();
			ArrayList all = null;

			WithTheDiagramWindow(delegate(DiagramEditorForm window, ElementView2 view)
			{
				AddSelected(view, first);
				second.Source = first.Source;
				view.MainDiagram.Diagram.AddBodyElement(second);
				view.DiagramView.DiagramView.Select(view.DiagramView.GetMatchingElementUI(first));
				// Ctrl+A as the program gets it: the router's key filter, the window active
				ProgramDriver.MarkActive(window);
				MouseTests.HoldCtrl(true);
				try
				{
					Message key = Message.Create(view.DiagramView.Handle, 0x100, new IntPtr((int)Keys.A), IntPtr.Zero);
					((IMessageFilter)CommandRouter.GetInstance()).PreFilterMessage(ref key);
					all = view.DiagramView.DiagramView.GetElements();
				}
				finally
				{
					MouseTests.HoldCtrl(false);
				}
			});

			Assert.Equal(new object[] {first, second}, all.ToArray());
		}
	}
}
