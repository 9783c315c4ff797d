using System;
using System.Collections;
using System.Diagnostics;
using System.IO;
using System.Windows.Forms;
using Microsoft.Win32;
using SequenceDiagramEditor;
using Xunit;

namespace Dalriza.Tests.Shell
{
	public class CommandTests : IDisposable
	{
		private readonly string m_keyPath = @"Software\Dalriza\Tests\" + Guid.NewGuid().ToString("N");

		public CommandTests()
		{
			ProgramDriver.StartWithANewModel(m_keyPath);
		}

		public void Dispose()
		{
			Registry.CurrentUser.DeleteSubKeyTree(m_keyPath, false);
		}

		[Fact]
		public void AZoomCommandOfTheMenuReachesTheActiveDiagramView()
		{
			float zoom = 0;

			ProgramDriver.RunWithTheMainWindow(delegate(DiagramEditorForm window)
			{
				ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, "ViewZoom200").PerformClick();
				zoom = ((ElementView2)window.ActiveMdiChild).DiagramView.Zoom;
			});

			Assert.Equal(2f, zoom);
		}

		[Fact]
		public void NewBlankSystemOpensASecondWindowWithANewModel()
		{
			int windows = 0;
			DiagramModel newModel = null;
			DiagramModel model = null;

			ProgramDriver.RunWithTheMainWindow(delegate(DiagramEditorForm window)
			{
				model = window.ModelObject;
				ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, "FileNewBlankSystem").PerformClick();
				windows = ErrorReporter.Instance.ModelForms.Length;
				DiagramEditorForm opened = (DiagramEditorForm)ErrorReporter.Instance.ModelForms[1];
				newModel = opened.ModelObject;
				opened.Close();
			});

			Assert.Equal(2, windows);
			Assert.NotSame(model, newModel);
		}

		[Fact]
		public void OpenItemOpensTheDiagramSelectedInTheTree()
		{
			ModelNode diagram = null;
			ActionItem opened = null;

			ProgramDriver.RunWithTheMainWindow(delegate(DiagramEditorForm window)
			{
				diagram = window.ModelObject.ChildNodes[0];
				window.ActiveMdiChild.Close();
				window.ModelTreeView.SetActiveNode(diagram, true);
				ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, "FileOpenItem").PerformClick();
				opened = ((ElementView2)window.ActiveMdiChild).MainDiagram;
			});

			Assert.Same(diagram, opened);
		}

		[Fact]
		public void TheFileMenuListsTheRecentFilesAndOneOpensItsModel()
		{
			string path = Path.Combine(Path.GetTempPath(), "dalriza-recent-" + Guid.NewGuid().ToString("N") + ".sdx");
			string openedName = null;

			try
			{
				ProgramDriver.RunWithTheMainWindow(delegate(DiagramEditorForm window)
				{
					DiagramModel saved = new DiagramModel();
					saved.ChildNodes[0].Name = "Ordering";
					ErrorReporter.Instance.SaveModelToFile(saved, path);
					ToolStripMenuItem fileMenu = ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, "FileMenu");
					fileMenu.ShowDropDown();
					ProgramDriver.FindMenuItem(fileMenu.DropDownItems, path).PerformClick();
					fileMenu.HideDropDown();
					DiagramEditorForm opened = (DiagramEditorForm)ErrorReporter.Instance.ModelForms[1];
					openedName = opened.ModelObject.ChildNodes[0].Name;
					opened.Close();
				});
			}
			finally
			{
				File.Delete(path);
			}

			Assert.Equal("Ordering", openedName);
		}

		[Fact]
		public void TheNewSequenceDiagramCommandAddsTheNamedDiagramToTheModelAndOpensIt()
		{
			bool ran = false;
			bool commandDone = false;
			bool acceptsAnEmptyName = true;
			ModelNode added = null;
			int views = 0;
			string selectedInTree = null;

			EventHandler step = delegate
			{
				foreach (Form form in Application.OpenForms)
				{
					NewItemDialog dialog = form as NewItemDialog;
					if ((dialog != null) && dialog.Visible)
					{
						Button ok = null;
						foreach (Control control in dialog.Controls)
						{
							if ((control is Button) && (((Button)control).DialogResult == DialogResult.OK))
							{
								ok = (Button)control;
							}
						}
						dialog.NameText = string.Empty;
						acceptsAnEmptyName = ok.Enabled;
						dialog.NameText = "Orders";
						ok.PerformClick();
						return;
					}

					DiagramEditorForm window = form as DiagramEditorForm;
					if ((window != null) && window.Visible && !ran)
					{
						// The command's dialog is modal: click later, so that this step returns and the
						// next steps answer the dialog.
						ran = true;
						window.BeginInvoke(new MethodInvoker(delegate
						{
							ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, "FileNewSequenceDiagram").PerformClick();
							commandDone = true;
						}));
						return;
					}

					if ((window != null) && commandDone)
					{
						foreach (ModelNode child in window.ModelObject.ChildNodes)
						{
							if (child.Name == "Orders")
							{
								added = child;
							}
						}
						views = window.MdiChildren.Length;
						selectedInTree = window.ModelTreeView.SelectedNode.Text;
						window.Close();
						return;
					}
				}
			};

			ProgramDriver.Run(step);

			Assert.True(ran);
			Assert.False(acceptsAnEmptyName);
			Assert.IsType<ActionItem>(added);
			Assert.Equal(2, views);
			Assert.Equal("Orders", selectedInTree);
		}

		[Fact]
		public void GettingStartedOfTheHelpMenuShowsTheSideWindowBesideTheMainWindow()
		{
			Form owner = null;

			ProgramDriver.RunWithTheMainWindow(delegate(DiagramEditorForm window)
			{
				ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, "HelpGettingStarted").PerformClick();
				foreach (Form form in Application.OpenForms)
				{
					if ((form is SideWindow) && form.Visible)
					{
						owner = form.Owner;
					}
				}
			});

			Assert.IsType<DiagramEditorForm>(owner);
		}

		[Fact]
		public void CustomizeKeyboardListsTheMenuCommandsAndTheRouterRunsAClickAndABoundKeyOnceEach()
		{
			System.Collections.Generic.List<string> listed = new System.Collections.Generic.List<string>();
			float clickZoom = 0;
			float zoom = 0;
			string title = null;

			ProgramDriver.RunCommand(delegate(DiagramEditorForm window)
			{
				ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, "ToolsCustomizeKeyboard").PerformClick();

				// Zoom In clicked, then F6 bound to it in its context pressed in the active window's diagram
				ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, "ViewZoomIn").PerformClick();
				clickZoom = ((ElementView2)window.ActiveMdiChild).DiagramView.Zoom;
				CommandRouter router = CommandRouter.GetInstance();
				CommandDefinition zoomIn = router.GetCommand((long)Dalriza.SDB.Commands.ViewZoomIn);
				router.BindKeyContext(zoomIn.CommandId, Keys.F6, ((ActionNode)zoomIn.Contexts[0]).Level);
				router.ReloadSchemes(false);
				ProgramDriver.MarkActive(window);
				Message key = Message.Create(window.ActiveMdiChild.Handle, 0x100, new IntPtr((int)Keys.F6), IntPtr.Zero);
				((IMessageFilter)router).PreFilterMessage(ref key);
				zoom = ((ElementView2)window.ActiveMdiChild).DiagramView.Zoom;
			}, delegate(Form form)
			{
				KeyboardMappingDialog dialog = form as KeyboardMappingDialog;
				if ((dialog != null) && dialog.Visible && (listed.Count == 0))
				{
					title = dialog.Text;
					foreach (ListViewItem item in dialog.CommandList.Items)
					{
						listed.Add(item.Text + " " + item.SubItems[1].Text);
					}
					((Button)dialog.AcceptButton).PerformClick();
					return true;
				}
				return false;
			});

			Assert.Equal("Customize Keyboard", title);
			Assert.Contains("Open... Ctrl+O", listed);
			Assert.Contains("Customize Keyboard... ", listed);
			Assert.Equal(1.25f, clickZoom);
			Assert.Equal(1.25f * 1.25f, zoom);
		}

		[Fact]
		public void ImportFromDiagramsMakesAClassifierForEachLifelineWithoutOneWithTheNamesItsElementsUse()
		{
			ObjectElement customer = new ObjectElement();
			customer.Name = "Customer";
			ObjectElement shop = new ObjectElement();
			shop.Name = "Shop";
			IClassifier shopClassifier = null;
			ArrayList tree = new ArrayList();
			int classifiers = 0;

			ProgramDriver.RunWithTheMainWindow(delegate(DiagramEditorForm window)
			{
				EditContext diagram = ((ElementView2)window.ActiveMdiChild).MainDiagram.Diagram;
				diagram.AddHeaderElement(customer);
				diagram.AddHeaderElement(shop);
				ActionElement pay = new ActionElement();
				pay.Name = "Pay";
				pay.Source = customer;
				diagram.InsertElement(pay, -1, true);
				shopClassifier = window.ModelObject.CreateNewClassifier("Shop", false, null);
				ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, "ClassifierToolsImportFromDiagrams").PerformClick();
				foreach (TreeNode node in window.ReportTreeView.Nodes[0].Nodes)
				{
					tree.Add(node.Text);
				}
				classifiers = window.ModelObject.GetClassifierList().Count;
			});

			Assert.Equal("Customer", customer.Classifier.ClassifierName);
			Assert.Equal(new string[] { "Pay" }, customer.Classifier.GetActionNames());
			Assert.Same(shopClassifier, shop.Classifier);
			Assert.Equal(2, classifiers);
			Assert.Contains("Customer", (string[])tree.ToArray(typeof(string)));
		}

		[Fact]
		public void SendFeedbackOfTheHelpMenuOpensTheFeedbackFormWhichSendsItsReport()
		{
			bool sent = false;
			string report = null;
			StringWriter written = new StringWriter();
			TextWriterTraceListener listener = new TextWriterTraceListener(written);
			Trace.Listeners.Add(listener);

			try
			{
				ProgramDriver.RunCommand(delegate(DiagramEditorForm window)
				{
					ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, "HelpSendFeedback").PerformClick();
				}, delegate(Form form)
				{
					FeedbackForm feedback = form as FeedbackForm;
					if ((feedback != null) && feedback.Visible && !sent)
					{
						sent = true;
						report = feedback.GetFeedbackReport();
						foreach (Control control in feedback.Controls)
						{
							if ((control is Button) && (((Button)control).DialogResult == DialogResult.OK))
							{
								((Button)control).PerformClick();
							}
						}
						return true;
					}
					return false;
				});
			}
			finally
			{
				Trace.Listeners.Remove(listener);
			}

			Assert.True(sent);
			Assert.Contains(report, written.ToString());
		}

		[Fact]
		public void RenameEditsTheDiagramSelectedInTheTreeInPlaceAndItsTabFollows()
		{
			bool editing = false;
			string name = null;
			string shown = null;
			string caption = null;

			ProgramDriver.RunWithTheMainWindow(delegate(DiagramEditorForm window)
			{
				ModelNode diagram = window.ModelObject.ChildNodes[0];
				window.ModelTreeView.SetActiveNode(diagram, true);
				window.ModelTreeView.Focus();
				TreeNode node = window.ModelTreeView.SelectedNode;
				ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, "EditRename").PerformClick();
				editing = node.IsEditing;
				foreach (Control editor in window.ModelTreeView.Controls)
				{
					editor.Text = "Checkout";
				}
				node.EndEdit(false);
				name = diagram.Name;
				shown = window.ModelTreeView.SelectedNode.Text;
				caption = window.ActiveMdiChild.Text;
			});

			Assert.True(editing, "the tree edits the node's name in place");
			Assert.Equal("Checkout", name);
			Assert.Equal("Checkout", shown);
			Assert.Equal("Checkout", caption);
		}

		[Fact]
		public void TheDiagramTabsContextMenuShowsItsCaption()
		{
			string[] texts = null;

			ProgramDriver.RunWithTheMainWindow(delegate(DiagramEditorForm window)
			{
				// the mouse over the diagram's tab, and the tab strip's context menu pops up
				Form diagram = window.ActiveMdiChild;
				System.Drawing.Point point = diagram.Parent.PointToScreen(new System.Drawing.Point(diagram.Left + 5, diagram.Top - 5));
				Cursor.Position = point;
				foreach (Control strip in diagram.Parent.Parent.Controls)
				{
					if (!(strip is MdiClient) && strip.RectangleToScreen(strip.ClientRectangle).Contains(point) && (strip.ContextMenu != null))
					{
						typeof(ContextMenu).GetMethod("OnPopup", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic).Invoke(strip.ContextMenu, new object[] { EventArgs.Empty });
						texts = System.Linq.Enumerable.ToArray(System.Linq.Enumerable.Select(System.Linq.Enumerable.Cast<MenuItem>(strip.ContextMenu.MenuItems), item => item.Text));
					}
				}
			});

			Assert.Equal(new string[] { "Close" }, texts);
		}

		[Fact]
		public void CustomizeKeyboardGivesTheChosenCommandThePressedKeyWhichRunsOnlyItAlsoAfterARestart()
		{
			// the schemes are saved in the settings folder: a folder of the test's own
			string settings = Path.Combine(Path.GetTempPath(), "dalriza-keys-" + Guid.NewGuid().ToString("N"));
			string xdg = Environment.GetEnvironmentVariable("XDG_CONFIG_HOME");
			Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", settings);
			ArrayList listed = null;
			float[] zooms = new float[3];

			try
			{
				ProgramDriver.RunCommand(delegate(DiagramEditorForm window)
				{
					ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, "ToolsCustomizeKeyboard").PerformClick();
					ProgramDriver.MarkActive(window);
					CommandRouter router = CommandRouter.GetInstance();
					Message key = Message.Create(window.ActiveMdiChild.Handle, 0x100, new IntPtr((int)Keys.F7), IntPtr.Zero);
					((IMessageFilter)router).PreFilterMessage(ref key);
					zooms[0] = ((ElementView2)window.ActiveMdiChild).DiagramView.Zoom;
					// as after a restart: the router on its base scheme alone, then the saved schemes loaded as at start
					router.ActivateScheme(router.BaseScheme.GetName());
					router.RemoveScheme("Custom");
					((IMessageFilter)router).PreFilterMessage(ref key);
					zooms[1] = ((ElementView2)window.ActiveMdiChild).DiagramView.Zoom;
					router.Deserialize(File.ReadAllBytes(Path.Combine(settings, "Dalriza.Library.keys")));
					((IMessageFilter)router).PreFilterMessage(ref key);
					zooms[2] = ((ElementView2)window.ActiveMdiChild).DiagramView.Zoom;
				}, delegate(Form form)
				{
					KeyboardMappingDialog dialog = form as KeyboardMappingDialog;
					if ((dialog != null) && dialog.Visible && (listed == null))
					{
						// F7 pressed in the key box and assigned to Zoom Out, then to Zoom In, twice
						foreach (string command in new string[] { "Zoom Out", "Zoom In", "Zoom In" })
						{
							foreach (ListViewItem item in dialog.CommandList.Items)
							{
								item.Selected = item.Text == command;
							}
							typeof(Control).GetMethod("OnKeyDown", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic).Invoke(dialog.KeyBox, new object[] { new KeyEventArgs(Keys.F7) });
							dialog.AssignButton.PerformClick();
						}
						listed = new ArrayList();
						foreach (ListViewItem item in dialog.CommandList.Items)
						{
							foreach (string keys in item.SubItems[1].Text.Split(','))
							{
								if (keys.Trim() == "F7")
								{
									listed.Add(item.Text);
								}
							}
						}
						((Button)dialog.AcceptButton).PerformClick();
						return true;
					}
					return false;
				});
			}
			finally
			{
				Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", xdg);
				if (Directory.Exists(settings))
				{
					Directory.Delete(settings, true);
				}
			}

			Assert.Equal(new object[] { "Zoom In" }, listed.ToArray());
			Assert.Equal(new float[] { 1.25f, 1.25f, 1.25f * 1.25f }, zooms);
		}

		[Fact]
		public void RenameWithNothingSelectedInTheDiagramEditsItsNodeInTheDiagramsTree()
		{
			bool editing = false;
			string name = null;

			ProgramDriver.RunWithTheMainWindow(delegate(DiagramEditorForm window)
			{
				// the diagram's node selected in the tree as its tab's activation selects it, the focus in the diagram
				window.ModelTreeView.SetActiveNode(window.ModelObject.ChildNodes[0], true);
				((ElementView2)window.ActiveMdiChild).DiagramView.Focus();
				TreeNode node = window.ModelTreeView.SelectedNode;
				ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, "EditRename").PerformClick();
				editing = node.IsEditing;
				foreach (Control editor in window.ModelTreeView.Controls)
				{
					editor.Text = "Checkout";
				}
				node.EndEdit(false);
				name = window.ModelObject.ChildNodes[0].Name;
			});

			Assert.True(editing, "the Diagrams tree edits the active diagram's name in place");
			Assert.Equal("Checkout", name);
		}
	}
}
