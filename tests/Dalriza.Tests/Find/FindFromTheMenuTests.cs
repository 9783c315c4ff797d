using System;
using System.Collections;
using System.Reflection;
using System.Windows.Forms;
using Microsoft.Win32;
using Dalriza.Tests.Shell;
using SequenceDiagramEditor;
using Xunit;

namespace Dalriza.Tests.Find
{
	/// <summary>
	/// Find from the main window's menu: going to a match opens its diagram and selects the element.
	/// </summary>
	public class FindFromTheMenuTests : IDisposable
	{
		private readonly string m_keyPath = @"Software\Dalriza\Tests\" + Guid.NewGuid().ToString("N");

		public FindFromTheMenuTests()
		{
			Dalriza.Tests.Shell.ProgramDriver.StartWithANewModel(m_keyPath);
		}

		public void Dispose()
		{
			Registry.CurrentUser.DeleteSubKeyTree(m_keyPath, false);
		}

		private static T Field<T>(object owner, string name)
		{
			return (T)owner.GetType().GetField(name, BindingFlags.Instance | BindingFlags.NonPublic).GetValue(owner);
		}

		/// <summary>Clicks the menu tool and returns the search window it opens.</summary>
		private static SearchReplaceForm OpenSearch(DiagramEditorForm window, string tool)
		{
			ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, tool).PerformClick();
			SearchReplaceForm search = null;
			foreach (Form open in Application.OpenForms)
			{
				if (open is SearchReplaceForm)
				{
					search = (SearchReplaceForm)open;
				}
			}
			return search;
		}

		[Fact]
		public void GoingToAMatchOpensItsDiagramAndSelectsTheElement()
		{
			bool selected = false;
			int matches = 0;
			ProgramDriver.RunWithTheMainWindow(delegate(DiagramEditorForm window)
			{
				ActionItem node = (ActionItem)window.ModelObject.ChildNodes[0];
				ObjectElement client = new ObjectElement();
				client.Name = "Client";
				node.Diagram.AddHeaderElement(client);
				ActionElement action = new ActionElement();
				action.Name = "check order";
				action.Source = client;
				node.Diagram.AddBodyElement(action);
				window.ModelObject.FireUpdateEvent(null, Dalriza.SDB.ModelUpdateEventType.StructuralChange, 0);
				Application.DoEvents();

				SearchReplaceForm search = OpenSearch(window, "EditFind");
				Field<OptionComboEditor>(search, "m_pStringTextBox").Text = "order";
				Field<Button>(search, "m_pFindButton").PerformClick();
				matches = Field<ListView>(search, "lvAttributes").Items.Count;
				Field<Button>(search, "btFind").PerformClick();
				Application.DoEvents();

				ElementView2 view = (ElementView2)window.ActiveMdiChild;
				DiagramElementUI actionView = view.DiagramView.GetMatchingElementUI(action);
				selected = (actionView != null) && view.DiagramView.DiagramView.Contains(actionView);

				search.Close();
			});

			Assert.Equal(1, matches);
			Assert.True(selected);
		}

		[Fact]
		public void TheTextKeysTypedInTheFindWhatBoxAreTheBoxsNotTheDiagramsCommands()
		{
			ArrayList handled = new ArrayList();
			ArrayList before = null;
			ArrayList after = null;
			ProgramDriver.RunWithTheMainWindow(delegate(DiagramEditorForm window)
			{
				ElementView2 view = (ElementView2)window.ActiveMdiChild;
				view.MainDiagram.Diagram.AddHeaderElement(new ObjectElement());
				ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, "SequenceDiagramAddAction").PerformClick();
				ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, "EditCopy").PerformClick();
				before = new ArrayList(view.MainDiagram.Diagram.Body.SubElements);
				SearchReplaceForm search = OpenSearch(window, "EditFind");
				Control box = Field<OptionComboEditor>(search, "m_pStringTextBox");
				// Mono leaves the main window active while the dialog shows
				ProgramDriver.MarkActive(window);
				Dalriza.Tests.Edit.MouseTests.HoldCtrl(true);
				try
				{
					Dalriza.Tests.Edit.MenuTests.PressTextKeys(box, handled);
				}
				finally
				{
					Dalriza.Tests.Edit.MouseTests.HoldCtrl(false);
				}
				after = new ArrayList(view.MainDiagram.Diagram.Body.SubElements);
				search.Close();
			});

			Assert.Equal(new bool[6], (bool[])handled.ToArray(typeof(bool)));
			Assert.Equal(before.ToArray(), after.ToArray());
		}

		[Fact]
		public void AfterCloseUndoTakesBackTheDialogsReplacementsInOneStepAndLeavesTheOlderEdit()
		{
			string replaced = null;
			string undone = null;
			int actions = 0;
			ProgramDriver.RunWithTheMainWindow(delegate(DiagramEditorForm window)
			{
				// the older edit: an action added from the Diagram menu
				ElementView2 view = (ElementView2)window.ActiveMdiChild;
				ObjectElement client = new ObjectElement();
				client.Name = "Client";
				view.MainDiagram.Diagram.AddHeaderElement(client);
				ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, "SequenceDiagramAddAction").PerformClick();
				ActionElement action = (ActionElement)view.MainDiagram.Diagram.Body.SubElements[0];
				action.Name = "check order and order more";

				SearchReplaceForm search = OpenSearch(window, "EditReplace");
				Field<OptionComboEditor>(search, "m_pStringTextBox").Text = "order";
				Field<Button>(search, "m_pFindButton").PerformClick();
				Field<OptionComboEditor>(search, "m_pReplaceComboEditor").Text = "stock";
				Field<Button>(search, "btReplaceAll").PerformClick();
				replaced = action.Name;
				Field<Button>(search, "btClose").PerformClick();
				Application.DoEvents();

				ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, "EditUndo").PerformClick();
				undone = action.Name;
				actions = view.MainDiagram.Diagram.Body.SubElements.Count;
			});

			Assert.Equal("check stock and stock more", replaced);
			Assert.Equal("check order and order more", undone);
			Assert.Equal(1, actions);
		}
	}
}
