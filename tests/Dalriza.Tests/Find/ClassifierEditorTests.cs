using System;
using System.Reflection;
using System.Windows.Forms;
using Microsoft.Win32;
using SequenceDiagramEditor;
using Xunit;

namespace Dalriza.Tests.Find
{
	/// <summary>
	/// The classifier's editor window shows a classifier's name, messages and attributes and
	/// writes what is typed back when it closes.
	/// </summary>
	public class ClassifierEditorTests : IDisposable
	{
		private readonly string m_keyPath = @"Software\Dalriza\Tests\" + Guid.NewGuid().ToString("N");

		public ClassifierEditorTests()
		{
			ErrorReporter.RegistryKeyPath = m_keyPath;
			new ApplicationController();
		}

		public void Dispose()
		{
			Registry.CurrentUser.DeleteSubKeyTree(m_keyPath, false);
		}

		private static T Field<T>(object owner, string name)
		{
			return (T)owner.GetType().GetField(name, BindingFlags.Instance | BindingFlags.NonPublic).GetValue(owner);
		}

		[Fact]
		public void TheEditorShowsTheClassifierAndWritesTheChangesBack()
		{
			DiagramModel model = new DiagramModel();
			ClassDefinition classifier = new ClassDefinition("Server");
			model.AddChildNode(classifier);
			classifier.AddMessageName("placeOrder", null);
			classifier.AddMessageAttributeName("amount", null);

			using (ModelElementForm form = new ModelElementForm(classifier))
			{
				form.Show();
				Application.DoEvents();
				Assert.Same(form, model.GetViewForNode(classifier));
				Assert.Equal("Server", Field<TextBox>(form, "m_txtName").Text);
				Assert.Equal("placeOrder\n", Field<TextBox>(form, "m_txtDetailsMessage").Text);
				TextBox attributes = Field<TextBox>(Field<ClassifierAttributesPage>(form, "m_fmrMessageDescription"), "m_txtAttributes");
				Assert.Equal("amount", attributes.Text);
				Assert.Equal(7, Field<ActiproSoftware.UIStudio.TabStrip.TabStrip>(form, "m_editorTabStrip").TabPages.Count);

				Field<TextBox>(form, "m_txtDetailsMessage").Text = "placeOrder\ncancelOrder";
				attributes.Text = "amount\ncurrency";
				Field<TextBox>(form, "m_txtName").Text = "OrderServer";
				Assert.True(form.IsDirty);
				Assert.Equal("OrderServer - Message Editor", form.Text);
				form.Close();
			}

			Assert.Equal("OrderServer", classifier.Name);
			Assert.Equal(new string[] {"placeOrder", "cancelOrder"}, classifier.GetMessageNames(null));
			Assert.Equal(new string[] {"amount", "currency"}, classifier.GetMessageAttributeNames(null));
			Assert.Null(model.GetViewForNode(classifier));
		}

		private static TreeNode FindTreeNode(TreeNodeCollection nodes, object tag)
		{
			foreach (TreeNode node in nodes)
			{
				TreeNode found = (node.Tag == tag) ? node : FindTreeNode(node.Nodes, tag);
				if (found != null)
				{
					return found;
				}
			}

			return null;
		}

		[Fact]
		public void ADoubleClickOnAClassifierInTheClassifierTreeOpensItsEditorAsATab()
		{
			Dalriza.Tests.Shell.ProgramDriver.StartWithANewModel(m_keyPath);

			Form opened = null;
			Form[] tabs = null;
			EventHandler step = delegate
			{
				foreach (Form form in Application.OpenForms)
				{
					DiagramEditorForm window = form as DiagramEditorForm;
					if ((window != null) && window.Visible && (opened == null))
					{
						ClassDefinition classifier = new ClassDefinition("Server");
						window.ModelObject.AddChildNode(classifier);
						window.ModelObject.FireUpdateEvent(null, Dalriza.SDB.ModelUpdateEventType.StructuralChange, 0);
						TreeNode node = FindTreeNode(window.ReportTreeView.Nodes, classifier);
						typeof(TreeView).GetMethod("OnNodeMouseDoubleClick", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(window.ReportTreeView, new object[] { new TreeNodeMouseClickEventArgs(node, MouseButtons.Left, 2, 0, 0) });
						opened = window.ModelObject.GetViewForNode(classifier);
						tabs = window.MdiChildren;
						window.Close();
						return;
					}
				}
			};
			Dalriza.Tests.Shell.ProgramDriver.Run(step);

			Assert.IsType<ModelElementForm>(opened);
			Assert.Contains(opened, tabs);
		}

		[Fact]
		public void SavedWithItsEditorOpenTheClassifierKeepsItsTimersAttributesAndLifeline()
		{
			Dalriza.Tests.Shell.ProgramDriver.StartWithANewModel(m_keyPath);
			string path = System.IO.Path.Combine(System.IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") + ".sdx");

			bool saved = false;
			EventHandler step = delegate
			{
				foreach (Form form in Application.OpenForms)
				{
					DiagramEditorForm window = form as DiagramEditorForm;
					if ((window != null) && window.Visible && !saved)
					{
						ClassDefinition classifier = new ClassDefinition("Server");
						window.ModelObject.AddChildNode(classifier);
						ObjectElement lifeline = new ObjectElement();
						lifeline.Classifier = classifier;
						((ActionItem)window.ModelObject.ChildNodes[0]).Diagram.AddHeaderElement(lifeline);
						window.ModelObject.FireUpdateEvent(null, Dalriza.SDB.ModelUpdateEventType.StructuralChange, 0);
						TreeNode node = FindTreeNode(window.ReportTreeView.Nodes, classifier);
						typeof(TreeView).GetMethod("OnNodeMouseDoubleClick", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(window.ReportTreeView, new object[] { new TreeNodeMouseClickEventArgs(node, MouseButtons.Left, 2, 0, 0) });
						Form editor = window.ModelObject.GetViewForNode(classifier);
						Field<TextBox>(Field<ClassifierTimersPage>(editor, "m_fmrOverviewTab"), "m_txtTimers").Text = "timeout\nretry";
						Field<TextBox>(Field<ClassifierAttributesPage>(editor, "m_fmrMessageDescription"), "m_txtAttributes").Text = "amount";
						ApplicationController.Instance.SaveModelToFile(window.ModelObject, path);
						saved = true;
						window.Close();
						return;
					}
				}
			};
			Dalriza.Tests.Shell.ProgramDriver.Run(step);

			DiagramModel opened = (DiagramModel)ModelFile.Read(path);
			System.IO.File.Delete(path);
			ClassDefinition openedClassifier = (ClassDefinition)opened.ChildNodes[1];
			Assert.Same(openedClassifier, ((ElementData)((ActionItem)opened.ChildNodes[0]).Diagram.Header.SubElements[0]).Classifier);
			Assert.Equal(new string[] {"amount"}, openedClassifier.GetMessageAttributeNames(null));
			using (ModelElementForm form = new ModelElementForm(openedClassifier))
			{
				form.Show();
				Application.DoEvents();
				Assert.Equal("timeout\nretry\n", Field<TextBox>(Field<ClassifierTimersPage>(form, "m_fmrOverviewTab"), "m_txtTimers").Text);
			}
		}
	}
}
