using System;
using Xunit;

namespace Dalriza.Tests.App
{
	/// <summary>
	/// Edits made through a diagram's EditContext with record go into the model's undo history.
	/// </summary>
	public class ModelEditTests
	{
		private DiagramModel m_model;
		private EditContext m_diagram;
		private ObjectElement m_client;
		private ObjectElement m_server;

		public ModelEditTests()
		{
			m_model = new DiagramModel();
			ActionItem node = new ActionItem("Login");
			m_model.AddChildNode(node);
			m_diagram = node.Diagram;
			m_client = new ObjectElement();
			m_client.Name = "Client";
			m_server = new ObjectElement();
			m_server.Name = "Server";
			m_diagram.AddHeaderElement(m_client);
			m_diagram.AddHeaderElement(m_server);
		}

		[Fact]
		public void ARecordedLifelineIsTakenOutByUndoAndPutBackByRedo()
		{
			ActorElement user = new ActorElement();
			user.Text = "User";
			m_diagram.InsertElement(user, 0, true);
			Assert.Equal(new object[] {user, m_client, m_server}, m_diagram.Header.SubElements.ToArray());

			Assert.NotNull(m_model.UndoManager.Undo());
			Assert.Equal(new object[] {m_client, m_server}, m_diagram.Header.SubElements.ToArray());

			Assert.NotNull(m_model.UndoManager.Redo());
			Assert.Equal(new object[] {user, m_client, m_server}, m_diagram.Header.SubElements.ToArray());
			Assert.Same(m_diagram.Header, user.Parent);
		}

		[Fact]
		public void AReplacedElementComesBackByUndo()
		{
			CallMessage call = new CallMessage();
			call.Source = m_client;
			call.Destination = m_server;
			ActionElement action = new ActionElement();
			action.Source = m_server;
			m_diagram.AddBodyElement(call);
			m_diagram.AddBodyElement(action);

			CreationMessage creation = new CreationMessage();
			creation.Source = m_client;
			creation.Destination = m_server;
			m_diagram.ReplaceElement(call, creation, true);
			Assert.Equal(new object[] {creation, action}, m_diagram.Body.SubElements.ToArray());

			Assert.NotNull(m_model.UndoManager.Undo());
			Assert.Equal(new object[] {call, action}, m_diagram.Body.SubElements.ToArray());

			Assert.NotNull(m_model.UndoManager.Redo());
			Assert.Equal(new object[] {creation, action}, m_diagram.Body.SubElements.ToArray());
		}

		[Fact]
		public void ALifelineReplacedByAnotherKindKeepsItsPlaceAndItsMessagesFollowItAndBackByUndo()
		{
			CallMessage call = new CallMessage();
			call.Source = m_client;
			call.Destination = m_server;
			m_diagram.AddBodyElement(call);

			ActorElement user = new ActorElement();
			m_diagram.ReplaceElement(m_client, user, true);
			Assert.Equal(new object[] {user, m_server}, m_diagram.Header.SubElements.ToArray());
			Assert.Same(user, call.Source);

			Assert.NotNull(m_model.UndoManager.Undo());
			Assert.Equal(new object[] {m_client, m_server}, m_diagram.Header.SubElements.ToArray());
			Assert.Same(m_client, call.Source);
		}
	}
}
