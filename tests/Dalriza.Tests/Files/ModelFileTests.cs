using System;
using System.IO;
using System.Reflection;
using System.Xml;
using SequenceDiagramEditor;
using Xunit;

namespace Dalriza.Tests.Files
{
	/// <summary>
	/// A model saved to a file and opened again, as the controller's save and open commands do.
	/// </summary>
	public class ModelFileTests : IDisposable
	{
		private readonly string m_folder = Path.Combine(Path.GetTempPath(), "dalriza-model-" + Guid.NewGuid().ToString("N"));

		public ModelFileTests()
		{
			Directory.CreateDirectory(m_folder);
			// The start registers the model's types (the controller's check before the main form).
			typeof(ApplicationController).GetMethod("RunCustomCheck", BindingFlags.NonPublic | BindingFlags.Instance)
				.Invoke(new ApplicationController(), null);
		}

		public void Dispose()
		{
			Directory.Delete(m_folder, true);
		}

		[Fact]
		public void ASavedModelOpensAgainEqual()
		{
			DiagramModel model = new DiagramModel();
			ActionItem node = (ActionItem)model.ChildNodes[0];
			node.Name = "Ordering";
			EditContext diagram = node.Diagram;
			diagram.Title = "Placing an order";
			ObjectElement client = new ObjectElement();
			client.Name = "Client";
			client.Documentation = "places orders";
			ObjectElement server = new ObjectElement();
			server.Name = "Server";
			diagram.AddHeaderElement(client);
			diagram.AddHeaderElement(server);
			CallMessage call = new CallMessage();
			call.Text = "placeOrder";
			call.Source = client;
			call.Destination = server;
			ActionElement action = new ActionElement();
			action.Name = "check stock";
			action.Source = server;
			diagram.AddBodyElement(call);
			diagram.AddBodyElement(action);
			model.AddChildNode(new ActionItem("Shipping"));
			ClassDefinition shop = new ClassDefinition("Shop");
			shop.Description = "sells things";
			shop.IgnoreCase = true;
			shop.SetTimersFromText("timeout\r\nretry");
			shop.AddStateName("open");
			shop.AddMessageName("pay", shop);
			shop.SetMessageAttributesFromText("amount", Guid.Empty);
			model.AddChildNode(shop);
			server.Classifier = shop;

			string path = Path.Combine(m_folder, "orders%41.sdx"); // a path, not a URL: %41 stays as it is
			ModelFile.Write(model, path);
			DiagramModel opened = (DiagramModel)ModelFile.Read(path);

			Assert.False(opened.IsModified);
			Assert.Equal(3, opened.ChildNodes.Count);
			Assert.Equal("Shipping", opened.ChildNodes[1].Name);
			ClassDefinition openedShop = Assert.IsType<ClassDefinition>(opened.ChildNodes[2]);
			Assert.Equal("Shop", openedShop.Name);
			Assert.Equal("sells things", openedShop.Description);
			Assert.True(openedShop.IgnoreCase);
			Assert.Equal(new string[] {"timeout", "retry"}, openedShop.GetTimerNames());
			Assert.Equal(new string[] {"open"}, openedShop.GetStateNames());
			Assert.Equal(new string[] {"pay"}, openedShop.GetMessageNames(openedShop));
			Assert.Equal("amount", openedShop.GetMessageAttributeNames(Guid.Empty)[0]);
			ActionItem openedNode = (ActionItem)opened.ChildNodes[0];
			Assert.Equal("Ordering", openedNode.Name);
			Assert.Equal(node.Id, openedNode.Id);
			EditContext openedDiagram = openedNode.Diagram;
			Assert.Equal("Placing an order", openedDiagram.Title);
			Assert.Equal(string.Empty, openedDiagram.Description);
			Assert.Equal(string.Empty, ((ActionItem)opened.ChildNodes[1]).Diagram.Title);

			Assert.Equal(2, openedDiagram.Header.SubElements.Count);
			ObjectElement openedClient = (ObjectElement)openedDiagram.Header.SubElements[0];
			ObjectElement openedServer = (ObjectElement)openedDiagram.Header.SubElements[1];
			Assert.Equal("Client", openedClient.Name);
			Assert.Equal("places orders", openedClient.Documentation);
			Assert.Equal("Server", openedServer.Name);
			Assert.Same(openedShop, openedServer.Classifier);
			Assert.Null(openedClient.Classifier);

			Assert.Equal(2, openedDiagram.Body.SubElements.Count);
			CallMessage openedCall = Assert.IsType<CallMessage>(openedDiagram.Body.SubElements[0]);
			ActionElement openedAction = Assert.IsType<ActionElement>(openedDiagram.Body.SubElements[1]);
			Assert.Equal("placeOrder", openedCall.Text);
			Assert.Same(openedClient, openedCall.Source);
			Assert.Same(openedServer, openedCall.Destination);
			Assert.Equal("check stock", openedAction.Name);
			Assert.Same(openedServer, openedAction.Source);
		}

		[Fact]
		public void AFileThatIsNotAModelIsRefused()
		{
			string text = Path.Combine(m_folder, "notes.txt");
			File.WriteAllText(text, "not a model");
			Assert.Throws<XmlException>(() => ModelFile.Read(text));

			string other = Path.Combine(m_folder, "page.xml");
			File.WriteAllText(other, "<html><body>not a model</body></html>");
			Assert.Throws<UnknownTypeException>(() => ModelFile.Read(other));
		}
	}
}
