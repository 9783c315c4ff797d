using System;
using System.Reflection;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using Microsoft.Win32;
using SequenceDiagramEditor;
using Xunit;

namespace Dalriza.Tests.Find
{
	/// <summary>
	/// Find and replace through the program's dialog: the matches of a search in a model, replacing
	/// one or all of them, and undoing a replace.
	/// </summary>
	public class FindReplaceTests : IDisposable
	{
		private readonly string m_keyPath = @"Software\Dalriza\Tests\" + Guid.NewGuid().ToString("N");
		private DiagramModel m_model;
		private ActionItem m_node;
		private ObjectElement m_client;
		private CallMessage m_call;
		private ActionElement m_action;

		public FindReplaceTests()
		{
			ErrorReporter.RegistryKeyPath = m_keyPath;
			new ApplicationController();

			m_model = new DiagramModel();
			m_node = new ActionItem("Orders");
			m_model.AddChildNode(m_node);
			EditContext diagram = m_node.Diagram;
			m_client = new ObjectElement();
			m_client.Name = "Client";
			ObjectElement server = new ObjectElement();
			server.Name = "Server";
			diagram.AddHeaderElement(m_client);
			diagram.AddHeaderElement(server);
			m_call = new CallMessage();
			m_call.Name = "placeOrder";
			m_call.Source = m_client;
			m_call.Destination = server;
			m_action = new ActionElement();
			m_action.Name = "check order and order more";
			m_action.Source = server;
			diagram.AddBodyElement(m_call);
			diagram.AddBodyElement(m_action);
		}

		public void Dispose()
		{
			Registry.CurrentUser.DeleteSubKeyTree(m_keyPath, false);
		}

		private static T Field<T>(object owner, string name)
		{
			return (T)owner.GetType().GetField(name, BindingFlags.Instance | BindingFlags.NonPublic).GetValue(owner);
		}

		private static void Click(Form form, string button)
		{
			Field<Button>(form, button).PerformClick();
			Application.DoEvents();
		}

		private SearchReplaceForm ShowForm()
		{
			SearchReplaceForm form = new SearchReplaceForm();
			form.Initialize(null, m_model, m_model);
			form.Show();
			Application.DoEvents();
			return form;
		}

		private static ListView Search(SearchReplaceForm form, string text)
		{
			Field<OptionComboEditor>(form, "m_pStringTextBox").Text = text;
			Click(form, "m_pFindButton");
			return Field<ListView>(form, "lvAttributes");
		}

		[Fact]
		public void FindListsTheMatchesReplaceChangesTheElementAndUndoRestoresIt()
		{
			using (SearchReplaceForm form = ShowForm())
			{
				ListView results = Search(form, "order");

				// "placeOrder" (the case is ignored) and the action's two; the diagram "Orders" too
				Assert.Equal(4, results.Items.Count);
				ReplaceMatch first = (ReplaceMatch)results.Items[0].Tag;
				Assert.Same(m_node, first.MatchObject);
				Assert.Equal("Orders", results.Items[0].SubItems[0].Text);

				ReplaceMatch call = null;
				foreach (ListViewItem item in results.Items)
				{
					if (((ReplaceMatch)item.Tag).MatchUserData == m_call)
					{
						call = (ReplaceMatch)item.Tag;
						item.Selected = true;
					}
				}
				Assert.NotNull(call);
				Assert.Equal("placeOrder", call.Text);

				Field<OptionComboEditor>(form, "m_pReplaceComboEditor").Text = "Bill";
				Click(form, "m_pReplaceButton");
				Assert.Equal("placeBill", m_call.Name);
				Assert.True(call.Replaced);
				Assert.True(Field<Button>(form, "btUndo").Enabled);

				Click(form, "btUndo");
				Assert.Equal("placeOrder", m_call.Name);
				Assert.False(call.Replaced);
				Assert.False(Field<Button>(form, "btUndo").Enabled);
			}
		}

		[Fact]
		public void ReplaceAllReplacesEveryMatchInATextAndUndoGoesBackOneAtATime()
		{
			using (SearchReplaceForm form = ShowForm())
			{
				Field<CheckBox>(form, "cbWholeWord").Checked = true;
				ListView results = Search(form, "order");
				// whole words only: the action's two
				Assert.Equal(2, results.Items.Count);

				Field<OptionComboEditor>(form, "m_pReplaceComboEditor").Text = "stock";
				Click(form, "btReplaceAll");
				Assert.Equal("check stock and stock more", m_action.Name);

				Click(form, "btUndo");
				Assert.Equal("check stock and order more", m_action.Name);
				Click(form, "btUndo");
				Assert.Equal("check order and order more", m_action.Name);
			}
		}

		[Fact]
		public void AnEmptySearchFindsNothing()
		{
			using (SearchReplaceForm form = ShowForm())
			{
				Assert.False(Field<Button>(form, "m_pFindButton").Enabled);
				ListView results = Search(form, "");
				Assert.Equal(0, results.Items.Count);
			}
		}

		[Fact]
		public void AMalformedPatternIsReportedEachTimeAndFindsNothing()
		{
			using (SearchReplaceForm form = ShowForm())
			{
				Field<CheckBox>(form, "cbRegularExpressions").Checked = true;
				int reported = 0;
				EventHandler idle = delegate
				{
					foreach (Form open in Application.OpenForms)
					{
						if (open.Modal && open.Visible)
						{
							reported++;
							open.Close();
							return;
						}
					}
				};
				Application.Idle += idle;
				try
				{
					Assert.Equal(0, Search(form, "order(").Items.Count);
					Click(form, "m_pFindButton");
				}
				finally
				{
					Application.Idle -= idle;
				}
				Assert.Equal(2, reported);
			}
		}

		[Fact]
		public void TheScopeAndTheFieldsChosenLimitTheSearch()
		{
			ClassDefinition classifier = new ClassDefinition("OrderService");
			m_model.AddChildNode(classifier);

			SearchQuery query = new SearchQuery(new Regex("order", RegexOptions.IgnoreCase));
			query.Classifiers = true;
			query.SearchDiagramNames = true;
			query.SearchNames = true;
			m_model.Search(query);
			Assert.Equal(1, query.Matches.Count);
			Assert.Same(classifier, ((ReplaceMatch)query.Matches[0]).MatchObject);

			query = new SearchQuery(new Regex("order", RegexOptions.IgnoreCase));
			query.SequenceDiagrams = true;
			query.SearchNames = true;
			m_model.Search(query);
			Assert.Equal(3, query.Matches.Count);
			foreach (ReplaceMatch match in query.Matches)
			{
				Assert.IsAssignableFrom<Element2>(match.MatchUserData);
			}
		}

		[Fact]
		public void AReplacementMayNameTheGroupsOfTheMatch()
		{
			SearchQuery query = new SearchQuery(new Regex(@"(\w+)Order"));
			query.SearchNames = true;
			m_node.Search(query);
			ReplaceMatch match = (ReplaceMatch)query.Matches[0];
			match.Replace("$1Invoice");
			Assert.Equal("placeInvoice", m_call.Name);
			match.UndoReplace();
			Assert.Equal("placeOrder", m_call.Name);
		}
	}
}
