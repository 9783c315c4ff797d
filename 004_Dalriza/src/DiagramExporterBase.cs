using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Printing;
using Dalriza.SDB.DiagramExport;

/// <summary>
/// Base of the exporters (PDF, RTF through the text control, PNG pages): it keeps the export's
/// state (pages, the current page, cancellation), the print controller that prints the
/// diagram's pages into pictures, and does nothing for the steps an exporter leaves alone.
/// </summary>
public class DiagramExporterBase : IDiagramExporter
{
	private DiagramPrintController m_printController;
	private DiagramImageExportFormat m_imageExportFormat = DiagramImageExportFormat.PortableNetworkGraphics;
	private bool m_cancelled;
	private int m_pageCount;
	private int m_currentPage;
	private int m_horizontalPages = 1;
	private int m_verticalPages = 1;

	public event CancelEventHandler ExportingDiagramPage;

	#region Export steps
	public virtual void BeginExport()
	{
		m_cancelled = false;
		m_pageCount = 0;
		m_currentPage = 0;
	}

	public virtual void EndExport()
	{
		SetPrintController(null);
	}

	public virtual void BeginTOC()
	{
	}

	public virtual void AddTOCEntry(Guid diagramId, string title, string path, string description)
	{
	}

	public virtual void EndTOC()
	{
	}

	public virtual void BeginDiagrams()
	{
	}

	public virtual void EndDiagrams()
	{
	}

	public virtual void BeginDiagramHeaderDocumentation(Guid diagramId, int noteCount)
	{
	}

	public virtual void AddDiagramHeaderDocumentationNote(string title, string text, int level)
	{
	}

	public virtual void CompleteDiagramHeaderDocumentation(Guid diagramId)
	{
	}

	/// <summary>
	/// Starts a diagram: the diagram is printed through this exporter's print controller.
	/// </summary>
	public virtual void BeginDiagramExport(PrintDocument document, Guid diagramId, string title, string name, string description, string path, ref bool printTitle, ref bool printDescription)
	{
		document.PrintController = PrintController;
	}

	public virtual void AddDiagramTitleBeforeDiagram(Guid diagramId, string title, ContentLayout layout)
	{
	}

	public virtual void AddDiagramDescriptionBeforeDiagram(Guid diagramId, string description, ContentLayout layout)
	{
	}

	public virtual void EndDiagramExport(Guid diagramId)
	{
	}

	public virtual void BeginDiagramDocumentation(Guid diagramId, int noteCount, bool newPage)
	{
	}

	public virtual void AddDiagramDocumentationNote(string title, string text, int level)
	{
	}

	public virtual void CompleteDiagramDocumentation(Guid diagramId)
	{
	}
	#endregion

	#region Pages
	public virtual Graphics GetMeasurementGraphics()
	{
		return Graphics.FromImage(new Bitmap(1, 1));
	}

	public virtual void ReleaseMeasurementGraphics(Graphics graphics)
	{
		graphics.Dispose();
	}

	/// <summary>
	/// The part of the diagram a page shows: the printer's page size (the page's printable size
	/// without margins, divided by the scale, as the diagram printer computed it) is kept.
	/// </summary>
	public virtual Size GetPageSize(PageSettings pageSettings, Size pageSize, SizeF scale, Size diagramSize)
	{
		return pageSize;
	}

	public virtual void SetDiagramPageCount(int horizontalPages, int verticalPages)
	{
		m_horizontalPages = Math.Max(1, horizontalPages);
		m_verticalPages = Math.Max(1, verticalPages);
		m_pageCount += m_horizontalPages * m_verticalPages;
	}

	public virtual void QueryPageSettings(int pageIndex, QueryPageSettingsEventArgs e, Size pageSize, int pageCount)
	{
	}

	/// <summary>
	/// Asks whether the page is exported (ExportingDiagramPage may cancel the export). The page is
	/// drawn as its picture, so its page and margin bounds are the picture's (the footer goes inside).
	/// </summary>
	public virtual PrintPageEventArgs BeginDiagramPage(int pageIndex, PrintPageEventArgs e)
	{
		Rectangle picture = new Rectangle(Point.Empty, PrintController.RenderArea);
		e = new PrintPageEventArgs(e.Graphics, picture, picture, e.PageSettings);
		m_currentPage++;
		if (ExportingDiagramPage != null)
		{
			CancelEventArgs args = new CancelEventArgs(false);
			ExportingDiagramPage(this, args);
			if (args.Cancel)
			{
				m_cancelled = true;
				e.Cancel = true;
			}
		}
		return e;
	}

	public virtual void EndDiagramPage(bool lastPage)
	{
	}

	public bool Cancelled
	{
		get {return m_cancelled;}
	}

	public int PageCount
	{
		get {return m_pageCount;}
	}

	public int CurrentPage
	{
		get {return m_currentPage;}
	}

	public virtual bool PerformDisplayCorrection
	{
		get {return false;}
	}

	public DiagramImageExportFormat ImageExportFormat
	{
		get {return m_imageExportFormat;}
		set {m_imageExportFormat = value;}
	}
	#endregion

	#region Print controller
	/// <summary>
	/// The controller the diagram's pages are printed with (made on first use).
	/// </summary>
	public DiagramPrintController PrintController
	{
		get
		{
			if (m_printController == null)
				m_printController = CreatePrintController() as DiagramPrintController;
			return m_printController;
		}
	}

	PrintController IDiagramExporter.PrintController
	{
		get {return PrintController;}
	}

	protected virtual PrintController CreatePrintController()
	{
		return new DiagramPrintController(null, m_imageExportFormat == DiagramImageExportFormat.PortableNetworkGraphics);
	}

	/// <summary>
	/// Replaces the print controller (null: a new one is made on next use), freeing the old one's
	/// pictures.
	/// </summary>
	protected void SetPrintController(PrintController controller)
	{
		if (m_printController != null && m_printController != controller)
			m_printController.ReleasePreviewPages();
		m_printController = controller as DiagramPrintController;
	}
	#endregion

	public virtual void Dispose()
	{
		SetPrintController(null);
	}
}
