using System;
using System.Drawing;
using System.Drawing.Printing;
using Xunit;

namespace Dalriza.Tests.Files
{
	/// <summary>
	/// A two-lifeline diagram printed through a print document into the print preview's controller.
	/// </summary>
	public class PrintTests
	{
		[Fact]
		public void APrintedDiagramShowsItsPagesInThePreview()
		{
			DiagramModel model = new DiagramModel();
			ActionItem node = (ActionItem)model.ChildNodes[0];
			EditContext diagram = node.Diagram;
			ObjectElement client = new ObjectElement();
			client.Name = "Client";
			ObjectElement server = new ObjectElement();
			server.Name = "Server";
			diagram.AddHeaderElement(client);
			diagram.AddHeaderElement(server);
			CallMessage call = new CallMessage();
			call.Text = "placeOrder";
			call.Source = client;
			call.Destination = server;
			diagram.AddBodyElement(call);

			using (PrintDocument document = new PrintDocument())
			using (SequenceDiagramPrinter printer = new SequenceDiagramPrinter())
			{
				PreviewPrintController preview = new PreviewPrintController();
				document.PrintController = preview;
				printer.SetModel(diagram);
				printer.IsPreview = true;
				printer.AttachDocument(document);

				if (PrinterSettings.InstalledPrinters.Count == 0)
				{
					// No printer: the print ends in the printer error that the window reports.
					Assert.Throws<InvalidPrinterException>(() => document.Print());
					return;
				}
				document.Print();

				PreviewPageInfo[] pages = preview.GetPreviewPageInfo();
				Assert.Single(pages);
				using (Bitmap page = new Bitmap(pages[0].Image))
				{
					int dark = 0;
					for (int x = 0; x < page.Width; x += 2)
						for (int y = 0; y < page.Height; y += 2)
							if (page.GetPixel(x, y).GetBrightness() < 0.5f)
								dark++;
					Assert.True(dark > 50, "the page shows the diagram (" + dark + " dark pixels)");
				}
			}
		}
	}
}
