/*
 * Drives printing and export of a sequence diagram through an IDiagramExporter window, which
 * supplies measurement graphics, adjusts page sizes and settings, and receives page begin/end
 * events and documentation notes. The constructor requires both the window and a DiagramExporter
 * forwarder, and copies the window's display-correction flag into IsPreview. Before printing, the
 * begin-print handler lays the diagram out on a borrowed measurement surface and reports the page
 * grid to the window. Each page is then wrapped in window begin/end calls, and the window can
 * cancel the job. Title and description appear only after the export setters turn them on and the
 * diagram has that text.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Printing;
using System.Collections;
using Dalriza;
using Dalriza.SDB;
using Dalriza.SDB.Sequence;
using Dalriza.SDB.Diagram;

/// <summary>
/// Renders the diagram to a <see cref="IDiagramExporter"/> implementation.
/// </summary>
public class DocumentationPrinter : SequenceDiagramPrinter
{
    #region CONSTRUCTOR
	/// <summary>
	/// Read only for its default-margins setting when body documentation begins.
	/// </summary>
	private DiagramExporter forwarder;
	private IDiagramExporter window;

    public DocumentationPrinter(DiagramExporter forwarder, IDiagramExporter window)
	{
		if(forwarder == null)
		{
            throw new ArgumentException("Forwarding form may not be null", StringDecoder.DecodeString("?\"*5(.?("));
		}

		if(window == null)
		{
            throw new ArgumentException("LayoutWindow cannot be null", StringDecoder.DecodeString("<5(7;..?("));
		}

		this.forwarder = forwarder;
		this.window = window;

		this.IsPreview = window.PerformDisplayCorrection;
    }
    #endregion CONSTRUCTOR

    #region Graphics
    public override Graphics GetGraphics()
	{
		// While a print pass has set CurrentGraphics, callers share that surface; otherwise a
		// fresh measurement surface is borrowed and prepared, and it must go back through
		// ReleaseGraphics.
		if(CurrentGraphics != null)
		{
			return CurrentGraphics;
		}

		Graphics retValue = this.window.GetMeasurementGraphics();
		PrepareForPrint(retValue);
		return retValue;
	}

	public override void ReleaseGraphics(Graphics graphics)
	{
		// The shared print surface belongs to the print pass, which clears and releases it itself;
		// only surfaces from the fallback path above are returned to the window.
		if(graphics == CurrentGraphics)
		{
			return; // Do not delete diagram graphics
		}

		this.window.ReleaseMeasurementGraphics(graphics);
	}
    #endregion

    #region Export
    /// <summary>
    /// Export flags start off, so the title and description overrides below stay false until these
    /// setters are called.
    /// </summary>
    private bool forceShowTitle = false;
    public void SetShowTitleForExport(bool show)
    {
        this.forceShowTitle = show;
    }

    private bool forceShowDescription = false;
    public virtual void SetShowDescriptionForExport(bool show)
    {
        this.forceShowDescription = show;
    }

    public virtual void ExportDiagramHeaderDocumentation(int pageId)
    {
        ArrayList headerDocs = new ArrayList();
        this.HeaderUI.ElementModel.GetHeaderDocumentation(headerDocs);
        // With no name/value pairs nothing is sent, so an empty header produces no Begin/Complete
        // pair.
        if (headerDocs.Count > 0)
        {
            window.BeginDiagramHeaderDocumentation(Diagram.GetId(), pageId);
            foreach (NameValuePair doc in headerDocs)
            {
                window.AddDiagramHeaderDocumentationNote(doc.Name, doc.Value, pageId);
            }
            window.CompleteDiagramHeaderDocumentation(Diagram.GetId());
        }
    }

    public virtual void ExportDiagramBodyDocumentation(DefaultableBoolean sourceDocumentationPriority, int pageId)
    {
        ArrayList bodyDocs = this.BodyUI.GetBodyDocumentation();

        // A first pass only checks that at least one note will be written, so Begin and Complete
        // are never sent around an empty block. A note counts when its text is non-empty and
        // either the priority is not Default or it is not element documentation.
        bool hasDocumentation = false;
        foreach (BodyDocumentationNote doc in bodyDocs)
        {
            if (doc.DocumentationStatement != null && doc.DocumentationStatement.Length > 0)
            {
                if (sourceDocumentationPriority != DefaultableBoolean.Default || !doc.IsElementDocumentation())
                {
                    hasDocumentation = true;
                    break;
                }
            }
        }

        if (hasDocumentation)
        {
            window.BeginDiagramDocumentation(Diagram.GetId(), pageId, forwarder.GetUseDefaultMargins());
            // Same filter as the first pass; changing one without the other could open a block
            // with no notes.
            foreach (BodyDocumentationNote doc in bodyDocs)
            {
                if (doc.DocumentationStatement != null && doc.DocumentationStatement.Length > 0)
                {
                    if (sourceDocumentationPriority != DefaultableBoolean.Default || !doc.IsElementDocumentation())
                    {
                        window.AddDiagramDocumentationNote(doc.ElementName, doc.DocumentationStatement, pageId);
                    }
                }
            }
            window.CompleteDiagramDocumentation(Diagram.GetId());
        }
    }
    #endregion

    #region Print/Preview Handling
    protected override void BeginPrintHandler(object sender, PrintEventArgs e)
	{
		// A ModelChange update rebuilds every element UI from the model, so layout uses the
		// current diagram.
		Update(ModelUpdateEventType.ModelChange);

		Graphics measurePage = window.GetMeasurementGraphics();
		try
		{
			PrepareForPrint(measurePage);
			// Layout and page counting read CurrentGraphics (the footer is measured with it), so
			// it must be set before they run.
			this.SetCurrentGraphics(measurePage);

			PositionElements(this.printDocument);

            // Compute and save the total number of pages
			this.pageCount = ComputeTotalPageCount(this.printDocument);
			// PrintSize holds columns and rows, so the window receives the page grid, not pixel
			// sizes.
			window.SetDiagramPageCount(this.PrintSize.Width, this.PrintSize.Height);
		}
		finally
		{
			// Cleared before release, so GetGraphics cannot return a released surface, even if
			// layout throws.
			base.SetCurrentGraphics(null);
            window.ReleaseMeasurementGraphics(measurePage);
		}

		this.currentPage = 1;
	}

	protected override void QueryPageSettingsHandler(object sender, QueryPageSettingsEventArgs e)
	{
		base.QueryPageSettingsHandler(sender, e);

		Size pageSize = GetPageSize(e.PageSettings);
		// Scaled per axis; e.g. 700x900 with a factor of 0.5x0.5 becomes 350x450.
		pageSize = new Size((int)(pageSize.Width * this.ScaleFactor.Width), (int)(pageSize.Height * this.ScaleFactor.Height));

        int buffer = this.ComputeOffsetForPage(currentPage);
		window.QueryPageSettings(this.currentPage, e, pageSize, buffer);
	}

    protected override void PrintPageHandler(object sender, PrintPageEventArgs ev)
    {
        // Raise the BeginDiagramPage for sub-printers to handle as they need to...
        PrintPageEventArgs newArgs = window.BeginDiagramPage(this.currentPage, ev);

        // Handle cancel by setting more pages to false...
        if (window.Cancelled)
        {
            // Cancelling skips base printing for this page and stops the job.
            ev.HasMorePages = false;
            ev.Cancel = true;
            return;
        }

        // The base prints with the window's arguments, so its HasMorePages and Cancel results are
        // copied back to ev for the print controller.
        base.PrintPageHandler(sender, newArgs);

        // Save the more pages flag returned by the protected method
        ev.HasMorePages = newArgs.HasMorePages;
        ev.Cancel = newArgs.Cancel;

        // Raise the Page End...
        window.EndDiagramPage(ev.HasMorePages);
    }

	protected override Size GetPageSize(PageSettings settings)
	{
		Size printSize = base.GetPageSize(settings);

		// The window's result, given the base size, scale factor and full diagram size, is the
		// size used for layout, paging and drawing.
		return window.GetPageSize(settings, printSize, this.ScaleFactor, this.Rectangle.Size);
	}

	protected override void DetermineMarginOffsets(Graphics g, PageSettings settings, Rectangle marginBounds, Rectangle printableBounds)
	{
		// PrintOffset is reset to empty whatever the margins, so no margin shift is applied.
		this.PrintOffset = Point.Empty;
	}
    #endregion

    public override bool ShouldDisplayTitle
    {
        // Requires the export flag and a non-empty title; a null or empty title stays hidden even
        // with the flag on.
        get { return this.forceShowTitle && SequenceDiagram.Title != null && SequenceDiagram.Title.Length > 0; }
    }

    public override bool ShouldDisplayDescription
    {
        get { return this.forceShowDescription && SequenceDiagram.Description != null && SequenceDiagram.Description.Length > 0; }
    }
}
