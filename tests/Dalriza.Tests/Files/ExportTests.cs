using System;
using System.Drawing;
using System.Drawing.Printing;
using System.Globalization;
using System.IO;
using System.Text;
using System.Text.RegularExpressions;
using Xunit;

namespace Dalriza.Tests.Files
{
	/// <summary>
	/// A two-lifeline diagram exported through DiagramExporter.Export into each exporter.
	/// </summary>
	public class ExportTests : IDisposable
	{
		private readonly string m_folder = Path.Combine(Path.GetTempPath(), "dalriza-export-" + Guid.NewGuid().ToString("N"));
		private DiagramModel m_model;
		private ActionItem m_node;

		public ExportTests()
		{
			Directory.CreateDirectory(m_folder);
			m_model = new DiagramModel();
			m_node = new ActionItem("Ordering");
			m_model.AddChildNode(m_node);
			EditContext diagram = m_node.Diagram;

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
			call.Documentation = "the order goes to the server";
			diagram.AddBodyElement(call);
		}

		public void Dispose()
		{
			Directory.Delete(m_folder, true);
		}

		/// <summary>Adds call messages step0, step1... from Client to Server to the diagram's body.</summary>
		private void AddCalls(int count)
		{
			for (int i = 0; i < count; i++)
			{
				CallMessage call = new CallMessage();
				call.Text = "step" + i;
				call.Source = m_node.Diagram.FindElementData("Client");
				call.Destination = m_node.Diagram.FindElementData("Server");
				m_node.Diagram.AddBodyElement(call);
			}
		}

		/// <summary>
		/// Exports the diagram; false where no printer is installed: the diagram is laid out on a
		/// printer's pages, and with none (no print queue under Mono) the export ends in the printer
		/// error that the program reports.
		/// </summary>
		private bool Export(IDiagramExporter target)
		{
			DiagramExporter exporter = new DiagramExporter(m_model);
			exporter.AddDiagram(m_node.Id);
			exporter.SetIncludeTableOfContents(true);
			exporter.SetIncludeDiagrams(true);
			exporter.SetExportDocument(target);
			if (PrinterSettings.InstalledPrinters.Count == 0)
			{
				Assert.Throws<InvalidPrinterException>(() => exporter.Export());
				return false;
			}
			Assert.True(exporter.Export());
			return true;
		}

		[Fact]
		public void PdfHoldsTheDiagramPagesAndNames()
		{
			string path = Path.Combine(m_folder, "diagram.pdf");
			using (PdfDiagramExporter pdf = new PdfDiagramExporter())
			{
				if (!Export(pdf))
					return;
				Assert.True(pdf.GetDocument().PageCount >= 1);
				pdf.GetDocument().Save(path);
			}

			string text = Encoding.GetEncoding("ISO-8859-1").GetString(File.ReadAllBytes(path));
			Assert.StartsWith("%PDF-", text);
			Assert.Contains("/Type /Page", text);
			Assert.Contains("Ordering", text);
			Assert.Contains("(Client)", text);
			Assert.Contains("(placeOrder)", text);
			Assert.Contains("/Subtype /Image", text);

			// The diagram's picture is as wide as its page (in points, not 14 times smaller).
			Match picture = Regex.Match(text, @"q ([\d.]+) 0 0 [\d.]+ [\d.]+ -?[\d.]+ cm /Im0 Do");
			Assert.True(float.Parse(picture.Groups[1].Value, CultureInfo.InvariantCulture) > 400, picture.Value);
			// The documentation's heading and caption boxes sit side by side on one row.
			MatchCollection boxes = Regex.Matches(text, @"w ([\d.]+) ([\d.]+) [\d.]+ [\d.]+ re S");
			Assert.Equal(boxes[0].Groups[2].Value, boxes[1].Groups[2].Value);
			Assert.True(float.Parse(boxes[1].Groups[1].Value, CultureInfo.InvariantCulture) > float.Parse(boxes[0].Groups[1].Value, CultureInfo.InvariantCulture));
		}

		[Fact]
		public void RtfHoldsTheElementNamesAndTheDocumentationTable()
		{
			string rtf;
			using (TextControlDiagramExporter textExporter = new TextControlDiagramExporter())
			{
				if (!Export(textExporter))
					return;
				rtf = textExporter.Output;
			}

			Assert.StartsWith("{\\rtf", rtf);
			Assert.Contains("Client", rtf);
			Assert.Contains("places orders", rtf);
			Assert.Contains("placeOrder", rtf);
			Assert.Contains("\\trowd", rtf);
			Assert.Contains("\\pict", rtf);
			// The diagram's marker becomes its section and picture: neither it nor the id is text.
			Assert.DoesNotContain(m_node.Id.ToString(), rtf);
			Assert.DoesNotContain("@@", rtf);
			// The tables span the printable width in twips (A4's 9028 or Letter's 9360 inside margins of an
			// inch: Mono's default paper varies), their name column an inch or more of it.
			MatchCollection rows = Regex.Matches(rtf, @"\\trowd.*?\\cellx(\d+).*?\\cellx(\d+)\n");
			Assert.Equal(2, rows.Count);
			foreach (Match row in rows)
			{
				Assert.True(int.Parse(row.Groups[1].Value) >= 1440, row.Value);
				Assert.True(int.Parse(row.Groups[2].Value) == 9028 || int.Parse(row.Groups[2].Value) == 9360, row.Value);
			}
		}

		[Fact]
		public void PngPagesAreWrittenAndNotBlank()
		{
			using (PngPageExporter png = new PngPageExporter(m_folder))
			{
				if (!Export(png))
					return;
			}

			string[] pages = Directory.GetFiles(m_folder, "*.png");
			Assert.NotEmpty(pages);
			Assert.Contains("Ordering Page 1.png", Path.GetFileName(pages[0]));
			using (Bitmap page = new Bitmap(pages[0]))
			{
				int dark = 0;
				for (int x = 0; x < page.Width; x += 2)
					for (int y = 0; y < page.Height; y += 2)
						if (page.GetPixel(x, y).GetBrightness() < 0.5f)
							dark++;
				Assert.True(dark > 50, "the page shows the diagram (" + dark + " dark pixels)");
			}
		}

		[Fact]
		public void ALandscapePdfPageIsThePaperTurnedAndItsPictureFitsInsideTheMargins()
		{
			if (PrinterSettings.InstalledPrinters.Count == 0)
			{
				return; // the export needs a printer (.ci/run makes one)
			}
			string path = Path.Combine(m_folder, "landscape.pdf");
			DiagramExporter exporter = new DiagramExporter(m_model);
			exporter.AddDiagram(m_node.Id);
			exporter.SetOrientationOption(DefaultableBoolean.True);
			using (PdfDiagramExporter pdf = new PdfDiagramExporter())
			{
				exporter.SetExportDocument(pdf);
				Assert.True(exporter.Export());
				pdf.GetDocument().Save(path);
			}

			// In points: the page is the paper turned (wider than high), the picture the area inside the
			// margins of an inch, at their corner.
			string text = File.ReadAllText(path);
			Match page = Regex.Match(text, @"/MediaBox \[0 0 ([\d.]+) ([\d.]+)\]");
			float width = float.Parse(page.Groups[1].Value, CultureInfo.InvariantCulture);
			float height = float.Parse(page.Groups[2].Value, CultureInfo.InvariantCulture);
			Assert.True(height > 590 && width > height, page.Value);
			Assert.Contains(string.Format(CultureInfo.InvariantCulture, "q {0:0.##} 0 0 {1:0.##} 72 72 cm /Im0 Do Q", width - 144, height - 144), text);
		}

		[Fact]
		public void ThePdfDocumentationTableNamesTheMessageAndTheActionInAColumnTheyFit()
		{
			ActionElement action = new ActionElement();
			action.Name = "confirmOrder";
			action.Source = m_node.Diagram.FindElementData("Server");
			action.Documentation = "the server confirms the order";
			m_node.Diagram.AddBodyElement(action);
			TimerSet timer = new TimerSet();
			timer.Name = "paymentTimer";
			timer.Source = m_node.Diagram.FindElementData("Server");
			timer.Documentation = "the server waits for the payment";
			m_node.Diagram.AddBodyElement(timer);
			string path = Path.Combine(m_folder, "documentation.pdf");
			using (PdfDiagramExporter pdf = new PdfDiagramExporter())
			{
				if (!Export(pdf))
					return;
				pdf.GetDocument().Save(path);
			}

			// Each row: the element's name, and on its line its documentation an inch and a half to the right.
			string text = File.ReadAllText(path);
			foreach (string[] row in new string[][] {new string[] {"placeOrder", "the order goes to the server"}, new string[] {"confirmOrder", "the server confirms the order"}, new string[] {"paymentTimer", "the server waits for the payment"}})
			{
				Match name = Regex.Match(text, @"([\d.]+) ([\d.]+) Td \(" + row[0] + @"\) Tj");
				Match documentation = Regex.Match(text, @"([\d.]+) ([\d.]+) Td \(" + row[1] + @"\) Tj");
				Assert.Equal(documentation.Groups[2].Value, name.Groups[2].Value);
				Assert.True(float.Parse(documentation.Groups[1].Value, CultureInfo.InvariantCulture) - float.Parse(name.Groups[1].Value, CultureInfo.InvariantCulture) >= 100, row[0]);
			}
			// The texts stand inside their boxes (a padding of 5 hundredths of an inch, 3.6 pt), and the
			// body's table 10 hundredths (7.2 pt) below the header's.
			Match client = Regex.Match(text, @"([\d.]+) [\d.]+ Td \(Client\) Tj ET\s*q [^\n]* w ([\d.]+) ([\d.]+) [\d.]+ ([\d.]+) re S");
			Match order = Regex.Match(text, @"([\d.]+) [\d.]+ Td \(placeOrder\) Tj ET\s*q [^\n]* w ([\d.]+) ([\d.]+) [\d.]+ ([\d.]+) re S");
			foreach (Match box in new Match[] {client, order})
			{
				Assert.Equal(3.6f, float.Parse(box.Groups[1].Value, CultureInfo.InvariantCulture) - float.Parse(box.Groups[2].Value, CultureInfo.InvariantCulture), 2);
			}
			Assert.Equal(7.2f, float.Parse(client.Groups[3].Value, CultureInfo.InvariantCulture) - float.Parse(order.Groups[3].Value, CultureInfo.InvariantCulture) - float.Parse(order.Groups[4].Value, CultureInfo.InvariantCulture), 2);
		}

		[Fact]
		public void EachPageOfATallDiagramHasItsPictureInItsSectionAndTheNextDiagramItsOwn()
		{
			if (PrinterSettings.InstalledPrinters.Count == 0)
			{
				return; // the export needs a printer (.ci/run makes one)
			}
			AddCalls(30);
			ActionItem shipping = new ActionItem("Shipping");
			m_model.AddChildNode(shipping);
			DiagramExporter exporter = new DiagramExporter(m_model);
			exporter.AddDiagram(m_node.Id);
			exporter.AddDiagram(shipping.Id);
			using (PngPageExporter png = new PngPageExporter(m_folder))
			{
				exporter.SetExportDocument(png);
				Assert.True(exporter.Export());
			}
			string rtf;
			using (TextControlDiagramExporter textExporter = new TextControlDiagramExporter())
			{
				exporter.SetExportDocument(textExporter);
				Assert.True(exporter.Export());
				rtf = textExporter.Output;
			}

			// One picture for each page that the PNG export wrote, each right after its diagram's section
			// tag: the first diagram's pages in its sections, then the second diagram's page in its own.
			int orderingPages = Directory.GetFiles(m_folder, "Ordering Page *.png").Length;
			Assert.True(orderingPages >= 2, orderingPages + " pages");
			MatchCollection pictures = Regex.Matches(rtf, @"((?:\\[a-z]+\d*)+),CX=\d+,CY=\d+\{\\pict");
			Assert.Equal(orderingPages + 1, Regex.Matches(rtf, @"\{\\pict").Count);
			Assert.Equal(orderingPages + 1, pictures.Count);
			for (int i = 1; i < orderingPages; i++)
			{
				Assert.Equal(pictures[0].Groups[1].Value, pictures[i].Groups[1].Value);
			}
			Assert.NotEqual(pictures[0].Groups[1].Value, pictures[orderingPages].Groups[1].Value);
			Assert.DoesNotContain("\f", rtf);
		}

		[Fact]
		public void OnEachPageOfATallDiagramTheFooterStandsBelowTheBodyAndNoMessageIsLost()
		{
			AddCalls(40);
			using (PngPageExporter png = new PngPageExporter(m_folder))
			{
				if (!Export(png))
					return;
			}

			// On each page the footer (the lowest rows with ink) has white above it, not the body's
			// lifelines running into it; and each of the 41 arrows is on one page, on the page of its label.
			string[] pages = Directory.GetFiles(m_folder, "Ordering Page *.png");
			Assert.True(pages.Length > 1, pages.Length + " pages");
			int arrows = 0;
			foreach (string path in pages)
			{
				using (Bitmap page = new Bitmap(path))
				{
					int[] longest = new int[page.Height];
					for (int y = 0; y < page.Height; y++)
					{
						int run = 0;
						for (int x = 0; x < page.Width; x++)
						{
							run = (page.GetPixel(x, y).GetBrightness() < 0.5f) ? run + 1 : 0;
							longest[y] = Math.Max(longest[y], run);
						}
						if ((y > 0) && (longest[y] > 150) && (longest[y - 1] <= 150))
							arrows++;
					}
					int bottom = page.Height - 1;
					while (longest[bottom] == 0)
						bottom--;
					int top = bottom;
					while ((top > 0) && (longest[top - 1] > 0))
						top--;
					Assert.True(bottom - top < 30, Path.GetFileName(path) + ": the footer runs into the body (rows " + top + " to " + bottom + ")");
					// Below the page's last arrow the middle of the arrow's span stays white down to the
					// footer: no label is left there for an arrow on the next page.
					int arrow = top;
					while (longest[arrow] <= 150)
						arrow--;
					int right = page.Width - 1;
					while (page.GetPixel(right, arrow).GetBrightness() >= 0.5f)
						right--;
					for (int y = arrow + 1; y < top; y++)
					{
						for (int x = right - longest[arrow] * 3 / 4; x < right - longest[arrow] / 4; x++)
							Assert.True(page.GetPixel(x, y).GetBrightness() >= 0.5f, Path.GetFileName(path) + ": a label below the last arrow, at row " + y);
					}
				}
			}
			Assert.Equal(41, arrows);
		}
	}
}
