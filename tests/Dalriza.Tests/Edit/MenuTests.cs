using System;
using System.Collections;
using System.Drawing;
using System.Reflection;
using System.Windows.Forms;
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
			bool ran = false;
			ArrayList before = null;
			ArrayList after = null;
			bool cutEnabled = false;

			ProgramDriver.Run(delegate
			{
				foreach (Form form in Application.OpenForms)
				{
					DiagramEditorForm window = form as DiagramEditorForm;
					if ((window != null) && window.Visible && !ran)
					{
						ran = true;
						ElementView2 view = (ElementView2)window.ActiveMdiChild;
						before = new ArrayList(view.MainDiagram.Diagram.Body.SubElements);
						ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, "DiagramMenu").ShowDropDown();
						ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, "SequenceDiagramAddAction").PerformClick();
						after = new ArrayList(view.MainDiagram.Diagram.Body.SubElements);
						cutEnabled = ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, "EditCut").Enabled;
						window.Close();
						return;
					}
				}
			});

			Assert.True(ran);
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

		/// <summary>
		/// Runs the program with a new model and calls the step once with its window and its diagram window, then closes it.
		/// </summary>
		private static void WithTheDiagramWindow(Action<DiagramEditorForm, ElementView2> step)
		{
			bool ran = false;
			ProgramDriver.Run(delegate
			{
				foreach (Form form in Application.OpenForms)
				{
					DiagramEditorForm window = form as DiagramEditorForm;
					if ((window != null) && window.Visible && !ran)
					{
						ran = true;
						step(window, (ElementView2)window.ActiveMdiChild);
						window.Close();
						return;
					}
				}
			});
			Assert.True(ran);
		}

		[Fact]
		public void RenameEditsTheSelectedLifelinesNameInPlaceAndUndoPutsItBack()
		{
			ObjectElement client = new ObjectElement();
			client.Name = "Client";
			string shown = null;
			string renamed = null;
			string afterUndo = null;

			WithTheDiagramWindow(delegate(DiagramEditorForm window, ElementView2 view)
			{
				view.MainDiagram.Diagram.AddHeaderElement(client);
				view.DiagramView.DiagramView.Select(view.DiagramView.GetMatchingElementUI(client));
				ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, "EditRename").PerformClick();
				TextBox editor = (TextBox)view.DiagramView.Controls[0];
				shown = editor.Text;
				editor.Text = "Customer";
				Send(editor, "OnKeyDown", new KeyEventArgs(Keys.Return));
				renamed = client.Name;
				ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, "EditUndo").PerformClick();
				afterUndo = client.Name;
			});

			Assert.Equal("Client", shown);
			Assert.Equal("Customer", renamed);
			Assert.Equal("Client", afterUndo);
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
			bool ran = false;
			bool typed = false;
			ArrayList added = null;
			int afterUndo = -1;

			ProgramDriver.Run(delegate
			{
				foreach (Form form in Application.OpenForms)
				{
					ElementEditForm input = form as ElementEditForm;
					if ((input != null) && input.Visible && !typed)
					{
						typed = true;
						input.Controls.Find("mElementName", true)[0].Text = "Customer";
						((Button)input.AcceptButton).PerformClick();
						return;
					}

					DiagramEditorForm window = form as DiagramEditorForm;
					if ((window != null) && window.Visible && !ran)
					{
						// the input form is modal: click later, so that the next steps fill it in
						ran = true;
						window.BeginInvoke(new MethodInvoker(delegate
						{
							ElementView2 view = (ElementView2)window.ActiveMdiChild;
							ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, "ViewInputForm").PerformClick();
							added = new ArrayList(view.MainDiagram.Diagram.Header.SubElements);
							ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, "EditUndo").PerformClick();
							afterUndo = view.MainDiagram.Diagram.Header.SubElements.Count;
							window.Close();
						}));
						return;
					}
				}
			});

			Assert.True(typed);
			Assert.Equal(1, added.Count);
			Assert.IsType<ObjectElement>(added[0]);
			Assert.Equal("Customer", ((ObjectElement)added[0]).Name);
			Assert.Equal(0, afterUndo);
		}

		[Fact]
		public void TheLifelinePagesElementTypeButtonMakesANewClassifierWithItsLifeline()
		{
			bool ran = false;
			bool asked = false;
			bool answered = false;
			ArrayList header = null;
			ClassDefinition made = null;

			ProgramDriver.Run(delegate
			{
				foreach (Form form in Application.OpenForms)
				{
					MessageOptionsDialog options = form as MessageOptionsDialog;
					if ((options != null) && options.Visible && !answered)
					{
						answered = true;
						options.SetName("Shop");
						((Button)options.AcceptButton).PerformClick();
						return;
					}

					ElementEditForm input = form as ElementEditForm;
					if ((input != null) && input.Visible && !asked)
					{
						asked = true;
						input.BeginInvoke(new MethodInvoker(delegate
						{
							((Button)input.Controls.Find("btnElementType", true)[0]).PerformClick();
							input.Close();
						}));
						return;
					}

					DiagramEditorForm window = form as DiagramEditorForm;
					if ((window != null) && window.Visible && !ran)
					{
						ran = true;
						window.BeginInvoke(new MethodInvoker(delegate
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
							window.Close();
						}));
						return;
					}
				}
			});

			Assert.True(answered);
			Assert.Equal("Shop", made.Name);
			Assert.Equal(1, header.Count);
			Assert.Equal("Shop", ((ObjectElement)header[0]).Name);
			Assert.Same(made, ((ObjectElement)header[0]).Classifier);
		}

		[Fact]
		public void TheInputFormShowsTheBlankPageForAnElementNoPageEdits()
		{
			bool ran = false;
			object shown = null;

			ProgramDriver.Run(delegate
			{
				foreach (Form form in Application.OpenForms)
				{
					ElementEditForm input = form as ElementEditForm;
					if ((input != null) && input.Visible && (shown == null))
					{
						shown = input.Page;
						((Button)input.AcceptButton).PerformClick();
						return;
					}

					DiagramEditorForm window = form as DiagramEditorForm;
					if ((window != null) && window.Visible && !ran)
					{
						ran = true;
						window.BeginInvoke(new MethodInvoker(delegate
						{
							ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, "SequenceDiagramAddSubDiagram").PerformClick();
							ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, "ViewInputForm").PerformClick();
							window.Close();
						}));
						return;
					}
				}
			});

			Assert.IsType<BlankEditorPanel>(shown);
		}
	}
}
