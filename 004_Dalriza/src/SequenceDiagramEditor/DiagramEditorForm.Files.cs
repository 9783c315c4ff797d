using System;
using System.Drawing.Printing;
using System.IO;
using System.Windows.Forms;

using Dalriza.SDB;

namespace SequenceDiagramEditor
{
	public partial class DiagramEditorForm
	{
		private PageSettings m_pageSettings;

		// --------------------------------------------------------------------------
		/// <summary>
		/// Runs the window's print and export commands on the active diagram (export: on every
		/// diagram of the model when no diagram view is active); false for other commands.
		/// </summary>
		private bool RunFileCommand(Commands command)
		{
			switch (command)
			{
				case Commands.FilePageSetup:
					ShowPageSetup();
					return true;
				case Commands.FilePrint:
					PrintDiagram(new SequenceDiagramPrinter(), false);
					return true;
				case Commands.FilePrintPreview:
					PrintDiagram(new SequenceDiagramPrinter(), true);
					return true;
				case Commands.FilePrintDocumentation:
					PrintDiagram(new DiagramPrinter(), true);
					return true;
				case Commands.FileExportToPDF:
					ExportDiagrams(CreateExporter(), new PdfDiagramExporter(), "PDF (*.pdf)|*.pdf");
					return true;
				case Commands.FileExportToRTF:
					ExportDiagrams(CreateExporter(), new TextControlDiagramExporter(), "RTF (*.rtf)|*.rtf");
					return true;
				case Commands.FileExportToImage:
					using (PngExportDialog dialog = new PngExportDialog(ModelObject))
					{
						if (dialog.ShowDialog(this) == DialogResult.OK)
						{
							DiagramExporter exporter = new DiagramExporter(ModelObject);
							foreach (ModelNode node in dialog.GetSelectedItems())
							{
								exporter.AddDiagram(node.Id);
							}
							dialog.ApplyPrintOptions(exporter);
							ExportDiagrams(exporter, new PngPageExporter(dialog.FolderPath), null);
						}
					}
					return true;
			}
			return false;
		} // RunFileCommand

		// --------------------------------------------------------------------------
		private ActionItem ActiveDiagramNode
		{
			get
			{
				return ActiveViewNode as ActionItem;
			}
		} // ActiveDiagramNode

		// --------------------------------------------------------------------------
		/// <summary>
		/// The page settings of the window's prints; with no printer, the printer error.
		/// </summary>
		private void ShowPageSetup()
		{
			if (m_pageSettings == null)
			{
				m_pageSettings = new PageSettings();
			}

			try
			{
				using (PageSetupDialog dialog = new PageSetupDialog())
				{
					dialog.PageSettings = m_pageSettings;
					dialog.ShowDialog(this);
				}
			}
			catch (InvalidPrinterException)
			{
				ApplicationController.Instance.ApplyPageSettings(m_pageSettings);
			}
		} // ShowPageSetup

		// --------------------------------------------------------------------------
		/// <summary>
		/// Prints the active diagram through a print document, after the print dialog or in the
		/// print preview; with no printer, the printer error.
		/// </summary>
		private void PrintDiagram(SequenceDiagramPrinter printer, bool preview)
		{
			ActionItem node = ActiveDiagramNode;

			if (node == null)
			{
				return;
			}

			using (PrintDocument document = new PrintDocument())
			{
				document.DocumentName = node.Name;
				printer.SetModel(node.Diagram);
				printer.AttachDocument(document);
				try
				{
					if (m_pageSettings != null)
					{
						document.DefaultPageSettings = m_pageSettings;
					}

					if (preview)
					{
						printer.IsPreview = true;
						using (PrintPreviewDialog dialog = new PrintPreviewDialog())
						{
							dialog.Document = document;
							dialog.ShowDialog(this);
						}
					}
					else
					{
						using (PrintDialog dialog = new PrintDialog())
						{
							dialog.Document = document;
							if (dialog.ShowDialog(this) == DialogResult.OK)
							{
								document.Print();
							}
						}
					}
				}
				catch (InvalidPrinterException)
				{
					ApplicationController.Instance.ApplyPrintDocument(document);
				}
				finally
				{
					printer.DetachDocument(document);
					printer.Dispose();
				}
			}
		} // PrintDiagram

		// --------------------------------------------------------------------------
		/// <summary>
		/// An export of the active diagram (or of all diagrams of the model), with the table of
		/// contents and the diagrams' documentation, on the pages the page setup gave.
		/// </summary>
		private DiagramExporter CreateExporter()
		{
			DiagramExporter exporter = new DiagramExporter(ModelObject);
			if (ActiveDiagramNode != null)
			{
				exporter.AddDiagram(ActiveDiagramNode.Id);
			}
			else
			{
				AddDiagrams(exporter, ModelObject);
			}
			exporter.SetIncludeTableOfContents(true);
			exporter.SetIncludeDiagrams(true);
			if (m_pageSettings != null)
			{
				// The page setup's margins and orientation.
				exporter.SetPageMargins(m_pageSettings.Margins);
				exporter.SetOrientationOption(m_pageSettings.Landscape ? DefaultableBoolean.True : DefaultableBoolean.False);
			}
			return exporter;
		} // CreateExporter

		// --------------------------------------------------------------------------
		/// <summary>
		/// Exports through DiagramExporter into the exporter; a file exporter's result is saved
		/// where the save dialog says. With no printer, the printer error.
		/// </summary>
		private void ExportDiagrams(DiagramExporter exporter, IDiagramExporter target, string filter)
		{
			string path = null;

			if (filter != null)
			{
				using (SaveFileDialog dialog = new SaveFileDialog())
				{
					dialog.Filter = filter;
					if (dialog.ShowDialog(this) != DialogResult.OK)
					{
						target.Dispose();
						return;
					}
					path = dialog.FileName;
				}
			}

			exporter.SetExportDocument(target);
			try
			{
				if (exporter.Export() && (path != null))
				{
					if (target is PdfDiagramExporter)
					{
						((PdfDiagramExporter)target).GetDocument().Save(path);
					}
					else if (target is TextControlDiagramExporter)
					{
						File.WriteAllText(path, ((TextControlDiagramExporter)target).Output);
					}
				}
			}
			catch (InvalidPrinterException)
			{
				ApplicationController.Instance.ApplyPrinterSettings(null);
			}
			finally
			{
				target.Dispose();
			}
		} // ExportDiagrams

		// --------------------------------------------------------------------------
		private static void AddDiagrams(DiagramExporter exporter, ModelNode node)
		{
			foreach (ModelNode child in node.ChildNodes)
			{
				if (child is ActionItem)
				{
					exporter.AddDiagram(child.Id);
				}
				AddDiagrams(exporter, child);
			}
		} // AddDiagrams
	} // DiagramEditorForm
} // SequenceDiagramEditor
