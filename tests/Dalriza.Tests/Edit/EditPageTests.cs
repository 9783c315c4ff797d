using System;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;
using Xunit;

namespace Dalriza.Tests.Edit
{
	/// <summary>
	/// Opening an element shows its edit page (ElementEditForm through the page's LoadElementUI and the
	/// view's LoadInputForm); OK hands the page's values to the element through HandleEnterRequest.
	/// </summary>
	public class EditPageTests
	{
		private static Control Find(Control parent, string name)
		{
			Control[] found = parent.Controls.Find(name, true);
			Assert.True(found.Length == 1, name + " is on the page");
			return found[0];
		}

		[Fact]
		public void EachElementOpensItsPageAndAChangeTypedThereReachesTheElement()
		{
			DiagramModel model = new DiagramModel();
			ActionItem node = new ActionItem("Order");
			model.AddChildNode(node);
			EditContext diagram = node.Diagram;
			ObjectElement client = new ObjectElement();
			client.Name = "Client";
			ObjectElement server = new ObjectElement();
			server.Name = "Server";
			ClassDefinition serverClass = new ClassDefinition("OrderServer");
			model.AddChildNode(serverClass);
			serverClass.AddMessageName("placeOrder", null);
			serverClass.AddMessageName("cancelOrder", null);
			server.Classifier = serverClass;
			diagram.AddHeaderElement(client);
			diagram.AddHeaderElement(server);
			CallMessage call = new CallMessage();
			call.Text = "placeOrder";
			call.Source = client;
			call.Destination = server;
			ActionElement action = new ActionElement();
			action.Name = "check stock";
			action.Source = server;
			NoteElement2 note = new NoteElement2();
			TimerSet timer = new TimerSet();
			timer.Source = client;
			diagram.AddBodyElement(call);
			diagram.AddBodyElement(action);
			diagram.AddBodyElement(note);
			diagram.AddBodyElement(timer);
			ValueElement value = new ValueElement();
			diagram.AddHeaderElement(value);
			SimpleElement simple = new SimpleElement();
			simple.Source = client;
			diagram.AddBodyElement(simple);
			RelationshipDefinition relationship = new RelationshipDefinition();
			relationship.Source = client;
			diagram.AddBodyElement(relationship);

			using (ElementView2 window = new ElementView2(node))
			{
				window.DiagramView.Size = new Size(600, 400);
				Type[] pages = new Type[] {typeof(ElementEditorPage), typeof(MessagePropertiesPage), typeof(ActionEditorPanel), typeof(NoteInputForm), typeof(TimerEditPanel),
					typeof(ValueElementEditPage), typeof(SimpleElementEditPage), typeof(RelationshipEditPage)};
				DiagramElement[] elements = new DiagramElement[] {client, call, action, note, timer, value, simple, relationship};
				for (int i = 0; i < elements.Length; i++)
				{
					using (ElementEditorBase page = ElementEditForm.CreatePage(window.DiagramView, window.DiagramView.GetMatchingElementUI(elements[i])))
						Assert.IsType(pages[i], page);
				}

				using (ElementEditorBase lifelinePage = ElementEditForm.CreatePage(window.DiagramView, window.DiagramView.GetMatchingElementUI(client)))
					Assert.Equal("Client", Find(lifelinePage, "mElementName").Text);
				using (ElementEditorBase messagePage = ElementEditForm.CreatePage(window.DiagramView, window.DiagramView.GetMatchingElementUI(call)))
					Assert.Equal("placeOrder", Find(messagePage, "nameBox").Text);
				using (MessagePropertiesPage messagePage = (MessagePropertiesPage)ElementEditForm.CreatePage(window.DiagramView, window.DiagramView.GetMatchingElementUI(call)))
				{
					// the names offered are the receiving lifeline's classifier's messages
					Assert.Equal(2, ((OptionComboEditor)Find(messagePage, "nameBox")).Items.Count);
					Find(messagePage, "destinationBox").Text = "Client";
					Assert.Equal(1, ((OptionComboEditor)Find(messagePage, "nameBox")).Items.Count); // a blank one: Client has no classifier
				}

				DiagramElementUI actionView = window.DiagramView.GetMatchingElementUI(action);
				ElementEditorBase actionPage = ElementEditForm.CreatePage(window.DiagramView, actionView);
				Assert.Equal("check stock", Find(actionPage, "destinationEdit").Text);
				Find(actionPage, "destinationEdit").Text = "reserve stock";
				using (ElementEditForm form = new ElementEditForm(actionPage, diagram, actionView))
					Assert.True(form.ApplyChanges());

				Assert.Equal("reserve stock", action.Name);
				Assert.NotNull(window.DiagramView.GetMatchingElementUI(action));
				Assert.NotNull(model.UndoManager.Undo());
				Assert.Equal("check stock", action.Name);
			}
		}

		private static object Added(EditContext diagram, ArrayList before)
		{
			foreach (object element in diagram.Body.SubElements)
				if (!before.Contains(element))
					return element;
			return null;
		}

		[Fact]
		public void ANewElementMadeOnAPageAfterAnotherTakesNoneOfItsValues()
		{
			ActionItem node = (ActionItem)new DiagramModel().ChildNodes[0];
			EditContext diagram = node.Diagram;
			ObjectElement client = new ObjectElement();
			client.Name = "Client";
			diagram.AddHeaderElement(client);
			RelationshipDefinition relationship = new RelationshipDefinition();
			relationship.Source = client;
			relationship.Mandatory = true;
			relationship.CorrectiveActivity = node.Id;
			LifelineDefinition state = new LifelineDefinition();
			state.Source = client;
			diagram.AddBodyElement(relationship);
			diagram.AddBodyElement(state);

			using (ElementView2 window = new ElementView2(node))
			{
				window.DiagramView.Size = new Size(600, 400);
				// two relationships made one after the other on the page of one with a corrective activity
				ElementEditorBase relationshipPage = ElementEditForm.CreatePage(window.DiagramView, window.DiagramView.GetMatchingElementUI(relationship));
				ArrayList before = new ArrayList();
				using (ElementEditForm form = new ElementEditForm(relationshipPage, diagram, null, 16))
				{
					Assert.True(form.ApplyChanges());
					before.AddRange(diagram.Body.SubElements);
					Assert.True(form.ApplyChanges());
				}
				RelationshipDefinition second = (RelationshipDefinition)Added(diagram, before);
				Assert.Equal(Guid.Empty, second.CorrectiveActivity);
				Assert.False(second.Mandatory);

				ElementEditorBase statePage = ElementEditForm.CreatePage(window.DiagramView, window.DiagramView.GetMatchingElementUI(state));
				statePage.PreparePageFromPreviousElement(null);
				Find(statePage, "SourceEditor").Text = "Client";
				before = new ArrayList(diagram.Body.SubElements);
				using (ElementEditForm form = new ElementEditForm(statePage, diagram, null, 5))
					Assert.True(form.ApplyChanges());
				Assert.False(((LifelineDefinition)Added(diagram, before)).IsAbstractState);
			}
		}

		[Fact]
		public void EachLabelOfAnEditPageStandsBesideTheBoxItNamesAndNothingOnThePageOverlaps()
		{
			DiagramModel model = new DiagramModel();
			ActionItem node = new ActionItem("Order");
			model.AddChildNode(node);
			ObjectElement client = new ObjectElement();
			client.Name = "Client";
			node.Diagram.AddHeaderElement(client);
			ElementBase[] elements = new ElementBase[] {new CallMessage(), new BlockStart(), new ActionElement(), new TimerSet(),
				new Attribute2(), new LifelineDefinition(), new MessageDefinition(), new RelationshipDefinition()};
			// each page's labels, each followed by the box it names
			string[][] pairs = new string[][] {
				new string[] {"sourceLabel", "sourceBox", "destinationLabel", "destinationBox", "nameLabel", "nameBox", "attributesLabel", "attributesBox",
					"documentationLabel", "documentationBox", "returnTextLabel", "returnTextBox"},
				new string[] {"sourceLabel", "sourceEditorBox", "blockTextLabel", "blockTextEditorBox", "lengthLabel", "lengthEditor", "offsetLabel", "offsetEditor",
					"documentationLabel", "documentationEditor"},
				new string[] {"sourceLabel", "sourceEdit", "actionLabel", "destinationEdit", "documentationLabel", "triggerComments"},
				new string[] {"sourceLabel", "sourceComboEditor", "nameLabel", "nameComboEditor", "valueLabel", "valueTextBox", "documentationLabel", "documentationTextBox"},
				new string[] {"sourceLabel", "sourceEditorBox", "nameLabel", "nameEditor", "textLabel", "textBox"},
				new string[] {"MemberNameLabel", "NameEditor", "SourceLabel", "SourceEditor"},
				new string[] {"FromRole_Label", "FromEntityEditor", "ToRole_Label", "Role1Combo", "MemberNameLabel", "TransitionNameEditor", "DocumentationLabel", "TransitionDocEditor"},
				new string[] {"FromRole_Label", "FromEntityEditor", "ToRole_Label", "Role1Combo", "MemberNameLabel", "TransitionNameEditor", "DocumentationLabel", "TransitionDocEditor",
					"CorrectiveReferenceLabel", "m_editCorrectiveReference"}};
			foreach (ElementBase element in elements)
			{
				element.Source = client;
				node.Diagram.AddBodyElement(element);
			}

			using (ElementView2 window = new ElementView2(node))
			{
				window.DiagramView.Size = new Size(600, 400);
				for (int i = 0; i < elements.Length; i++)
				{
					DiagramElementUI view = window.DiagramView.GetMatchingElementUI(elements[i]);
					using (ElementEditForm form = new ElementEditForm(ElementEditForm.CreatePage(window.DiagramView, view), node.Diagram, view))
					{
						form.Show();
						for (int j = 0; j < pairs[i].Length; j += 2)
						{
							Rectangle label = Find(form.Page, pairs[i][j]).Bounds;
							Rectangle box = Find(form.Page, pairs[i][j + 1]).Bounds;
							int middle = (label.Top + label.Bottom) / 2;
							Assert.True((label.Right <= box.Left && middle >= box.Top && middle < box.Bottom) ||
								(label.Left == box.Left && label.Bottom <= box.Top && box.Top - label.Bottom <= 4), pairs[i][j] + " " + label + " beside " + pairs[i][j + 1] + " " + box);
						}
						foreach (Control one in form.Page.Controls)
							foreach (Control other in form.Page.Controls)
								Assert.True(one == other || !one.Bounds.IntersectsWith(other.Bounds), one.Name + " clear of " + other.Name);
					}
				}
			}
		}
	}
}
