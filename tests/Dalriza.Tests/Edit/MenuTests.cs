using System;
using System.Collections;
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

		[Fact]
		public void APanesCloseButtonClosesItAndTheViewMenuBringsItBack()
		{
			bool ran = false;
			bool closed = false;
			bool shown = false;

			ProgramDriver.Run(delegate
			{
				foreach (Form form in Application.OpenForms)
				{
					DiagramEditorForm window = form as DiagramEditorForm;
					if ((window != null) && window.Visible && !ran)
					{
						ran = true;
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
						window.Close();
						return;
					}
				}
			});

			Assert.True(ran);
			Assert.True(closed);
			Assert.True(shown);
		}
	}
}
