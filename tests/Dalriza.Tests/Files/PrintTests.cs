using System;
using System.Drawing;
using System.Drawing.Printing;
using System.Reflection;
using System.Windows.Forms;
using Microsoft.Win32;
using SequenceDiagramEditor;
using Dalriza.Tests.Shell;
using Xunit;

namespace Dalriza.Tests.Files
{
	/// <summary>
	/// A two-lifeline diagram printed through a print document into the print preview's controller.
	/// </summary>
	public class PrintTests
	{
		private class DocumentationPrinterPages : DiagramPrinter
		{
			/// <summary>The pages of rows of the heights given, in pages.</summary>
			public int Count(PrintDocument document, params double[] heights)
			{
				ApplyMinimumMargins(document.DefaultPageSettings);
				int page = GetPageSize(document.DefaultPageSettings).Height;
				System.Collections.ArrayList rows = (System.Collections.ArrayList)typeof(DiagramPrinter).GetField("m_scenarios", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(this);
				int top = 0;
				foreach (double height in heights)
				{
					TextPairCell row = new TextPairCell("title", "text");
					row.RowBounds = new Rectangle(0, top, 100, (int)(height * page));
					top += row.RowBounds.Height;
					rows.Add(row);
				}
				return ComputeTotalPageCount(document);
			}
		}

		[Fact]
		public void ARowTallerThanAPageTakesThePagesItNeedsAndTheNextRowStartsAPageWhenItDoesNotFit()
		{
			if (PrinterSettings.InstalledPrinters.Count == 0)
			{
				return; // page settings need a printer (.ci/run makes one)
			}
			using (PrintDocument document = new PrintDocument())
			using (DocumentationPrinterPages printer = new DocumentationPrinterPages())
				Assert.Equal(3, printer.Count(document, 1.5, 0.9));
		}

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
					int dark = 0, bottom = 0, left = page.Width, right = 0;
					for (int x = 0; x < page.Width; x += 2)
						for (int y = 0; y < page.Height; y += 2)
							if (page.GetPixel(x, y).GetBrightness() < 0.5f)
							{
								dark++;
								bottom = Math.Max(bottom, y);
							}
					Assert.True(dark > 50, "the page shows the diagram (" + dark + " dark pixels)");
					// The footer (the lowest text) stands below the printed area and inside the left and right margins.
					for (int x = 0; x < page.Width; x++)
						for (int y = bottom - 8; y <= bottom; y++)
							if (page.GetPixel(x, y).GetBrightness() < 0.5f)
							{
								left = Math.Min(left, x);
								right = Math.Max(right, x);
							}
					Margins margins = document.DefaultPageSettings.Margins;
					Assert.True(bottom > page.Height - margins.Bottom && left >= margins.Left && right <= page.Width - margins.Right, bottom + ", " + left + ", " + right);
				}
			}
		}

		private static Control FindControl(Control parent, string text)
		{
			foreach (Control control in parent.Controls)
			{
				Control found = (control.Text == text) ? control : FindControl(control, text);
				if (found != null)
				{
					return found;
				}
			}
			return null;
		}

		[Fact]
		public void ThePageSetupsOrientationReachesThePreviewAndTheExports()
		{
			if (PrinterSettings.InstalledPrinters.Count == 0)
			{
				return; // Page Setup needs a printer (.ci/run makes one)
			}
			string keyPath = @"Software\Dalriza\Tests\" + Guid.NewGuid().ToString("N");
			ProgramDriver.StartWithANewModel(keyPath);

			bool? previewLandscape = null;
			object exportOrientation = null;
			try
			{
				ProgramDriver.RunCommand(delegate(DiagramEditorForm window)
				{
					ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, "FilePageSetup").PerformClick();
					ProgramDriver.FindMenuItem(window.MainMenuStrip.Items, "FilePrintPreview").PerformClick();
					DiagramExporter exporter = (DiagramExporter)typeof(DiagramEditorForm).GetMethod("CreateExporter", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(window, null);
					exportOrientation = exporter.GetOrientationOption();
				}, delegate(Form form)
				{
					if ((form.Text == "Page Setup") && form.Visible)
					{
						((RadioButton)FindControl(form, "L&andscape")).Checked = true;
						((Button)FindControl(form, "OK")).PerformClick();
						return true;
					}

					PrintPreviewDialog preview = form as PrintPreviewDialog;
					if ((preview != null) && preview.Visible)
					{
						previewLandscape = preview.Document.DefaultPageSettings.Landscape;
						preview.Close();
						return true;
					}
					return false;
				});
			}
			finally
			{
				Registry.CurrentUser.DeleteSubKeyTree(keyPath, false);
			}

			Assert.Equal(true, previewLandscape);
			Assert.Equal(DefaultableBoolean.True, exportOrientation);
		}

		[Fact]
		public void ADiagramPrintedInLandscapeStartsBelowItsTopMargin()
		{
			if (PrinterSettings.InstalledPrinters.Count == 0)
			{
				return; // printing needs a printer (.ci/run makes one)
			}
			DiagramModel model = new DiagramModel();
			ActionItem node = (ActionItem)model.ChildNodes[0];
			ObjectElement client = new ObjectElement();
			client.Name = "Client";
			node.Diagram.AddHeaderElement(client);

			float top = 0;
			using (PrintDocument document = new PrintDocument())
			using (SequenceDiagramPrinter printer = new SequenceDiagramPrinter())
			{
				// As the window prints after a page setup of landscape with a top margin of 40 mm.
				printer.SetModel(node.Diagram);
				printer.AttachDocument(document);
				document.DefaultPageSettings.Landscape = true;
				document.DefaultPageSettings.Margins = new Margins(100, 100, 157, 100);
				document.PrintPage += delegate(object sender, PrintPageEventArgs e)
				{
					top = e.Graphics.Transform.OffsetY;
				};
				document.Print();
			}

			Assert.Equal(157f, top);
		}

		[Fact]
		public void EachPrintedPageOfATallDiagramShowsItsMessages()
		{
			if (PrinterSettings.InstalledPrinters.Count == 0)
			{
				return; // printing needs a printer (.ci/run makes one)
			}
			DiagramModel model = new DiagramModel();
			ActionItem node = (ActionItem)model.ChildNodes[0];
			ObjectElement client = new ObjectElement();
			client.Name = "Client";
			ObjectElement server = new ObjectElement();
			server.Name = "Server";
			node.Diagram.AddHeaderElement(client);
			node.Diagram.AddHeaderElement(server);
			for (int i = 0; i < 40; i++)
			{
				CallMessage call = new CallMessage();
				call.Text = "step" + i;
				call.Source = client;
				call.Destination = server;
				node.Diagram.AddBodyElement(call);
				ActionElement action = new ActionElement();
				action.Name = "act" + i;
				action.Source = server;
				node.Diagram.AddBodyElement(action);
			}

			using (PrintDocument document = new PrintDocument())
			using (SequenceDiagramPrinter printer = new SequenceDiagramPrinter())
			{
				PreviewPrintController preview = new PreviewPrintController();
				document.PrintController = preview;
				printer.SetModel(node.Diagram);
				printer.IsPreview = true;
				printer.AttachDocument(document);
				float offset = 0, scale = 0;
				int printedHeight = 0;
				document.PrintPage += delegate(object sender, PrintPageEventArgs e)
				{
					// Where the printer puts the diagram's units on the page.
					offset = e.Graphics.Transform.OffsetY;
					scale = e.Graphics.Transform.Elements[3];
					printedHeight = e.MarginBounds.Height;
				};
				document.Print();

				// As many pages as the messages fill: each shows a message's arrow, none only the lifelines;
				// nothing stands above the heads repeated on each page, and each arrow is on one page only,
				// under the heads and above the bottom margin.
				PreviewPageInfo[] pages = preview.GetPreviewPageInfo();
				Assert.True(pages.Length > 1, pages.Length + " pages");
				float headsBottom = offset + printer.HeaderUI.Bounds.Bottom * scale;
				int arrows = 0;
				for (int i = 0; i < pages.Length; i++)
				{
					using (Bitmap page = new Bitmap(pages[i].Image))
					{
						int longest = 0, last = 0;
						for (int y = 0; y < page.Height; y++)
						{
							int run = 0, row = 0;
							for (int x = 0; x < page.Width; x++)
							{
								run = (page.GetPixel(x, y).GetBrightness() < 0.5f) ? run + 1 : 0;
								row = Math.Max(row, run);
							}
							Assert.True(row == 0 || y > offset + printer.HeaderUI.Bounds.Top * scale - 1, "page " + (i + 1) + ": drawn above the heads at " + y);
							if ((row > 150) && (last <= 150))
							{
								arrows++;
								Assert.True(y > headsBottom && y < offset + printedHeight * scale, "page " + (i + 1) + ": an arrow at " + y);
							}
							last = row;
							longest = Math.Max(longest, row);
						}
						Assert.True(longest > 150, "page " + (i + 1) + " of " + pages.Length + " shows no message");
					}
				}
				Assert.Equal(40, arrows);
			}
		}
	}
}
