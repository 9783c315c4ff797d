using System;
using System.Drawing.Printing;
using Dalriza;

/// <summary>
/// A diagram node exports its diagram: the diagram is printed through a DocumentationPrinter into
/// the exporter's print controller, then its header and body documentation follow.
/// </summary>
public partial class ActionItem
{
	public override void ExportDiagram(DiagramExporter exporter, IDiagramExporter target)
	{
		using (PrintDocument document = new PrintDocument())
		using (DocumentationPrinter printer = new DocumentationPrinter(exporter, target))
		{
			document.DocumentName = Name;
			document.DefaultPageSettings.Margins = exporter.GetPageMargins();
			if (exporter.GetOrientationOption() != DefaultableBoolean.Unknown)
				document.DefaultPageSettings.Landscape = exporter.GetOrientationOption() == DefaultableBoolean.True;

			printer.SetModel(m_diagram);
			printer.AttachDocument(document);
			try
			{
				bool printTitle = true;
				bool printDescription = exporter.GetIncludeDiagrams();
				string title = m_diagram.Title.Length > 0 ? m_diagram.Title : Name;
				target.BeginDiagramExport(document, Id, Name, title, m_diagram.Description, Location, ref printTitle, ref printDescription);
				printer.SetShowTitleForExport(printTitle);
				printer.SetShowDescriptionForExport(printDescription);

				document.Print();
				if (target.Cancelled)
					return;
				target.EndDiagramExport(Id);

				// The documentation follows the diagram's pages, as wide as a page's printable area (in twips).
				PageSettings page = document.DefaultPageSettings;
				int width = (int)((DiagramExport2.GetPaperSize(page).Width - page.Margins.Left - page.Margins.Right) * 14.4);
				printer.ExportDiagramHeaderDocumentation(width);
				printer.ExportDiagramBodyDocumentation(DefaultableBoolean.True, width);
			}
			finally
			{
				printer.DetachDocument(document);
			}
		}
	}
}
