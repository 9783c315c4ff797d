/*
 * Runs a diagram export through an IDiagramExporter and holds the page, scale, orientation, margin
 * and format options that export nodes read back from it. Callers queue diagram ids with
 * AddDiagram, attach an exporter with SetExportDocument, and then call Export. Export writes an
 * optional table of contents and then each diagram, between the exporter's begin and end calls.
 * Two cancellable events are raised: PageExporting before each diagram, and ExportStarting, which
 * relays the exporter's own page event. Either can stop the loop early.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing.Printing;
using System.Runtime.CompilerServices;
using Dalriza;
using Dalriza.SDB.DiagramExport;

/// <summary>
/// The DiagramExporter class holds the options for exporting diagrams and
/// drives an exporter through the table of contents and the diagrams.
/// </summary>
public partial class DiagramExporter
{
	private CancelEventHandler m_pageExporting;
	private CancelEventHandler m_exportStarting;
	private IDiagramExporter m_exporter;
	/// <summary>
	/// Diagram ids in the order they were added; a duplicate id is exported twice.
	/// </summary>
	private ArrayList m_diagrams = new ArrayList();

	/// <summary>
	/// The m_bExportTOC flag allows an client to specify whether it
	/// is interested in getting a structure table of contents
	/// that indicates where a diagram appears in the heirarchy of diagrams.
	/// </summary>
	private bool m_bExportTOC = false;
	private bool m_bExportDiagrams = false;

	private Margins m_margins = new Margins();

	/// <summary>
	/// These three tri-state options start as Unknown; nothing shown here reads them except their
	/// getters.
	/// </summary>
	private DefaultableBoolean m_eScale = DefaultableBoolean.Unknown;
	private DefaultableBoolean m_eOrientation  = DefaultableBoolean.Unknown;
	private DefaultableBoolean m_eCenter  = DefaultableBoolean.Unknown;

	private bool m_bExportAllPages = false;
	private bool m_bSelectionOnly = false;
	private bool m_bExportInProgress = false;

	/// <summary>
	/// One-based index of the diagram currently being exported, or 0 before the diagram loop
	/// starts.
	/// </summary>
	private int m_CurrentPage = 0;

	private DiagramImageExportFormat m_imageExportFormat = DiagramImageExportFormat.PortableNetworkGraphics;

	private bool m_bUseDefaultMargins = false;
	private bool m_bEmbedFonts = false;

	public DiagramExporter(DiagramModel model)
	{
		m_model = model;
	}

	public void AddDiagram(Guid diagramId)
	{
		m_diagrams.Add(diagramId);
	}

	public bool Export()
	{
		// An exporter must be attached with SetExportDocument before Export is called.
		if (m_exporter == null)
			throw new InvalidOperationException(StringDecoder.DecodeString(""));

		// While Export runs, the exporter's page event is relayed to ExportStarting subscribers.
		// The finally block detaches the relay even if an exporter call throws.
		m_exporter.ExportingDiagramPage += new CancelEventHandler(HandleExportingDiagramPage);
		bool bCancelled = false;
		try
		{
			m_exporter.BeginExport();
			if (GetIncludeTableOfContents())
			{
				m_exporter.BeginTOC();
				foreach (Guid diagramId in m_diagrams)
				{
					// An id with no matching node is skipped silently.
					ModelNode node = ((ModelNode)m_model).FindNode(diagramId);
					if (node != null)
						node.ExportTOC(this, m_exporter);
				}
				m_exporter.EndTOC();
			}

			m_exporter.BeginDiagrams();
			m_CurrentPage = 0;
			foreach (Guid diagramId in m_diagrams)
			{
				// The counter is raised before PageExporting fires, so handlers see the number of
				// the diagram about to be exported. An id whose node is not found still counts.
				m_CurrentPage++;
				CancelEventArgs args = new CancelEventArgs(false);
				OnPageExporting(args);
				bCancelled = args.Cancel;
				if (!bCancelled)
				{
					ModelNode node = ((ModelNode)m_model).FindNode(diagramId);
					if (node != null)
						node.ExportDiagram(this, m_exporter);
					// The exporter can also cancel during a diagram; its flag is checked only
					// after that diagram finishes.
					bCancelled = m_exporter.Cancelled;
				}
				if (bCancelled)
					break;
			}

			// On cancellation EndDiagrams and EndExport are not called, and Export returns false.
			if (!bCancelled)
			{
				m_exporter.EndDiagrams();
				m_exporter.EndExport();
			}
		}
		finally
		{
			m_exporter.ExportingDiagramPage -= new CancelEventHandler(HandleExportingDiagramPage);
		}
		return !bCancelled;
	}

	/// <summary>
	/// Synchronized locks on this instance, so concurrent add and remove calls do not lose a
	/// handler.
	/// </summary>
	[MethodImpl(MethodImplOptions.Synchronized)]
	public void AddPageExporting(CancelEventHandler handler)
	{
		m_pageExporting += handler;
	}

	[MethodImpl(MethodImplOptions.Synchronized)]
	public void RemovePageExporting(CancelEventHandler handler)
	{
		m_pageExporting -= handler;
	}

	protected void OnPageExporting(CancelEventArgs e)
	{
		if (m_pageExporting != null)
			m_pageExporting(this, e);
	}

	[MethodImpl(MethodImplOptions.Synchronized)]
	public void AddExportStarting(CancelEventHandler handler)
	{
		m_exportStarting += handler;
	}

	[MethodImpl(MethodImplOptions.Synchronized)]
	public void RemoveExportStarting(CancelEventHandler handler)
	{
		m_exportStarting -= handler;
	}

	protected void OnExportStarting(CancelEventArgs e)
	{
		if (m_exportStarting != null)
			m_exportStarting(this, e);
	}

	public IDiagramExporter GetExportDocument()
	{
		return m_exporter;
	}

	public void SetExportDocument(IDiagramExporter exporter)
	{
		m_exporter = exporter;
		// The image format is copied to the exporter only here. Calling SetImageFormat later does
		// not reach an exporter that is already attached until SetExportDocument is called again.
		if (exporter != null)
			exporter.ImageExportFormat = GetImageFormat();
	}

	public bool GetIncludeTableOfContents()
	{
		return m_bExportTOC;
	}

	public void SetIncludeTableOfContents(bool value)
	{
		m_bExportTOC = value;
	}

	public bool GetIncludeDiagrams()
	{
		return m_bExportDiagrams;
	}

	public void SetIncludeDiagrams(bool value)
	{
		m_bExportDiagrams = value;
	}

	public Margins GetPageMargins()
	{
		return m_margins;
	}

	public void SetPageMargins(Margins value)
	{
		m_margins = value;
	}

	public DefaultableBoolean GetScaleOption()
	{
		return m_eScale;
	}

	public void SetScaleOption(DefaultableBoolean value)
	{
		m_eScale = value;
	}

	public DefaultableBoolean GetOrientationOption()
	{
		return m_eOrientation;
	}

	public void SetOrientationOption(DefaultableBoolean value)
	{
		m_eOrientation = value;
	}

	public DefaultableBoolean GetCenterOption()
	{
		return m_eCenter;
	}

	public void SetCenterOption(DefaultableBoolean value)
	{
		m_eCenter = value;
	}

	public bool GetExportAllPages()
	{
		return m_bExportAllPages;
	}

	public void SetExportAllPages(bool value)
	{
		m_bExportAllPages = value;
	}

	public bool GetExportSelectionOnly()
	{
		return m_bSelectionOnly;
	}

	public void SetExportSelectionOnly(bool value)
	{
		m_bSelectionOnly = value;
	}

	public int GetDiagramCount()
	{
		return m_diagrams.Count;
	}

	public int GetCurrentDiagram()
	{
		return m_CurrentPage;
	}

	/// <summary>
	/// Page counts come from the attached exporter; with no exporter they read as 0.
	/// </summary>
	public int GetCurrentPage()
	{
		if (m_exporter != null)
			return m_exporter.CurrentPage;
		return 0;
	}

	public int GetPageCount()
	{
		if (m_exporter != null)
			return m_exporter.PageCount;
		return 0;
	}

	public bool GetExportInProgress()
	{
		return m_bExportInProgress;
	}

	public void SetExportInProgress(bool value)
	{
		m_bExportInProgress = value;
	}

	public DiagramImageExportFormat GetImageFormat()
	{
		return m_imageExportFormat;
	}

	public void SetImageFormat(DiagramImageExportFormat value)
	{
		m_imageExportFormat = value;
	}

	public bool GetUseDefaultMargins()
	{
		return m_bUseDefaultMargins;
	}

	public void SetUseDefaultMargins(bool value)
	{
		m_bUseDefaultMargins = value;
	}

	public bool GetEmbedFonts()
	{
		return m_bEmbedFonts;
	}

	public void SetEmbedFonts(bool value)
	{
		m_bEmbedFonts = value;
	}

	/// <summary>
	/// The same CancelEventArgs instance is passed on, so a Cancel set by an ExportStarting
	/// subscriber reaches the exporter.
	/// </summary>
	private void HandleExportingDiagramPage(object sender, CancelEventArgs e)
	{
		OnExportStarting(e);
	}
}
