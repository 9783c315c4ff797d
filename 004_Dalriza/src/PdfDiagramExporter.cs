using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Printing;
using System.Drawing.Imaging;
using System.IO;
using O2S.Components.PDF4NET;
using O2S.Components.PDF4NET.Graphics;
using O2S.Components.PDF4NET.Graphics.Fonts;

/// <summary>
/// File export service that supports outputting to PDF files.
/// </summary>
public class PdfDiagramExporter : DiagramExporterBase
{
    #region Member Vars

    /// <summary>
    /// Variable to reference the output PDF document being created.
    /// </summary>
    PDFDocument m_objPDFDocument;

    /// <summary>
    /// Variable to hold a GDI+ graphics object for measurement.
    /// </summary>
    System.Drawing.Graphics m_objMeasurementGraphics;

    /// <summary>
    /// Variable to hold a standard System.Windows.Forms.Control.
    /// </summary>
    System.Windows.Forms.Control m_objControl;

    /// <summary>
    /// Variable to track the list of control page information.
    /// </summary>
    System.Collections.ArrayList m_arrControlPageList = new System.Collections.ArrayList();

    /// <summary>
    /// Variable to track the current export control page information.
    /// </summary>
    DiagramExport2 m_objCurControlPage;

    /// <summary>
    /// Variable to track the current PDFPage being filled in.
    /// </summary>
    PDFPage m_objCurrentPage = null;

    /// <summary>
    /// Variable to track the current vertical PDF output position.
    /// </summary>
    float m_fltVerticalPosition = 0.0f;

    /// <summary>
    /// Variable to hold the resource font used by the PDF generation. We need
    /// to be able to measure the text strings to be able to allocate
    /// the text.
    /// </summary>
    protected PDFFont textFont;

    /// <summary>
    /// List of images that need to be disposed
    /// </summary>
    private List<System.Drawing.Image> m_lstDisposableImages = new List<System.Drawing.Image>();

    #endregion


    #region Constructors and Destructors

    /// <summary>
    /// Constructor
    /// </summary>
    public PdfDiagramExporter()
    {
    }

    #endregion


    #region Public Overrides

    /// <summary>
    /// Called when an export operation is beginning.
    /// </summary>
    public override void BeginExport()
    {
        // The base class runs first so its export state is set before the PDF document and
        // measurement objects are created here.
        base.BeginExport();

        // Start a new PDF document
        this.m_objPDFDocument = new PDFDocument();

        // Start the measurement graphics we'll use to measure text with
        this.m_objControl = new System.Windows.Forms.Control();
        // The handle must exist before CreateGraphics can be called on this control at line 106.
        this.m_objControl.CreateControl();

        // Default the viewer to start in "normal view"
        this.m_objPDFDocument.ViewerPreferences.FitWindow = false;

        // Start the measurement graphics object we'll use to measure the
        // content with
        this.m_objMeasurementGraphics = this.m_objControl.CreateGraphics();
        // Hundredths of an inch as the page unit, so measurements come back in the same units as
        // the print settings. For example, a string 2 inches wide measures as 200.
        this.m_objMeasurementGraphics.PageScale = 0.01f;
        this.m_objMeasurementGraphics.PageUnit = GraphicsUnit.Inch;
    }

    /// <summary>
    /// Called when a diagram is to be exported.
    /// </summary>
    /// <param name="prtdoc">The PrintDocument that is prepared
    /// to print the diagram.</param>
    /// <param name="diagramId">Key of the diagram that's being printed.
    /// </param>
    /// <param name="title">Title of the diagram.</param>
    /// <param name="labelDocInformation1">Detail description Label Information1 info</param>
    /// <param name="labelDocInformation2">Detail description Label Information2 Info</param>
    /// <param name="labelDocInformation3">Detail description Label Information3 Info</param>
    /// <param name="bCancel">Gets/Sets if the device should cancel the 
    /// printing.</param>
    /// <param name="bSuppressPreview">Gets/Sets if the print preview 
    /// dialog should be suppressed. If this value is set to true the
    /// service should default to the target output format and not 
    /// require user interface.</param>
    public override void BeginDiagramExport(PrintDocument prtdoc,
        System.Guid diagramId, string title,
        string labelDocInformation1, string labelDocInformation2, string labelDocInformation3,
        ref bool bCancel, ref bool bSuppressPreview)
    {
        // The base class records the diagram before its page settings are captured below.
        base.BeginDiagramExport(prtdoc, diagramId, title,
            labelDocInformation1, labelDocInformation2, labelDocInformation3, 
            ref bCancel, ref bSuppressPreview);

        // Ensure that we populate the documents information with
        // the current diagram details
        DiagramExport2 objInfo = new DiagramExport2(
            diagramId,title
            , DiagramExport2.GetPaperSize(prtdoc.DefaultPageSettings)
            , prtdoc.DefaultPageSettings.Margins
            , prtdoc.DefaultPageSettings.Landscape);
        // The three label texts are stored with the diagram. LabelInformationDescription1 is later
        // used as the bookmark title in EndDiagramExport.
        objInfo.SetLabelInformationDescription1(labelDocInformation1);
        objInfo.SetLabelInformationDescription2(labelDocInformation2);
        objInfo.SetLabelInformationDescription3(labelDocInformation3);
		
		// Only the first diagram added to the export gets the first-page flag. Every later diagram
		// keeps the default.
		if( m_arrControlPageList.Count == 0 )
		{
			objInfo.IsFirst = true;
		}

        // The list keeps every diagram of this export so FindExport can look up its page settings
        // by id when the diagram ends.
        this.m_arrControlPageList.Add(objInfo);

        // Header and documentation notes take their margins and page size from this entry until
        // another diagram begins or ends.
        this.m_objCurControlPage = objInfo;
    }

    /// <summary>
    /// Called before a diagram header documentation note is added to the output 
    /// document based on the logical note it represents.
    /// </summary>
    /// <param name="diagramId">Unique Identifier of the diagram that the 
    /// documentation item belongs to.</param>
    /// <param name="intWidth">Width of the note to be added expressed in twips.</param>
    public override void BeginDiagramHeaderDocumentation(System.Guid diagramId
        , int intWidth)
    {
        // Let the base class do its work first
        base.BeginDiagramHeaderDocumentation(diagramId, intWidth);

        // Start a new document
        DrawingHelpers.ResetDocumentInfo();

        // Ensure that we have the default font to use
        using (System.Drawing.Font font = new System.Drawing.Font(StringDecoder
            .DecodeString("\u001B(3;6"), 10.0f))
        {
            // The TrueTypeFont is built while the GDI+ font is still alive. The GDI+ font is
            // disposed on leaving the using block, and only the PDF font is kept.
            this.textFont = new TrueTypeFont(font, false);
        }

        // Page down to the next page
        this.StartNewPage(DrawingHelpers.LineDrawer.TwipsToPDFPoint(m_objCurControlPage.ControlPageMargins.Top));
    }

    /// <summary>
    /// Called before a diagram header documentation note is added to the output 
    /// document based on the logical note it represents.
    /// </summary>
    /// <param name="strHeading">Heading to be placeed on the note.</param>
    /// <param name="strCaption">Caption to be placed on the note.</param>
    /// <param name="intWidth">Width of the note to be added expressed in twips.</param>
    public override void AddDiagramHeaderDocumentationNote(string strHeading
        , string strCaption, int intWidth)
    {
        // Let the base class do its work first
        base.AddDiagramHeaderDocumentationNote(strHeading, strCaption, intWidth);

        // Cache some data
        float fltCurrentPageTop = 0;
        // These all stay 0 when no diagram is current. The bottom limit is then 0, so the test
        // below always starts a new page.
        float fltCurrentPageLeft = 0;
        float fltCurrentPageBottom = 0;
        if (this.m_objCurControlPage != null)
        {
            // Margins and page size are stored in twips and converted to PDF points before being
            // compared with the vertical position.
            fltCurrentPageTop = DrawingHelpers.LineDrawer.TwipsToPDFPoint(this.m_objCurControlPage.ControlPageMargins.Top);
            fltCurrentPageLeft = DrawingHelpers.LineDrawer.TwipsToPDFPoint(this.m_objCurControlPage.ControlPageMargins.Left);
            // The usable bottom is the page height minus the bottom margin.
            fltCurrentPageBottom = DrawingHelpers.LineDrawer.TwipsToPDFPoint(this.m_objCurControlPage.ControlPageSize.Height)
                - DrawingHelpers.LineDrawer.TwipsToPDFPoint(this.m_objCurControlPage.ControlPageMargins.Bottom);
        }

        // Inner padding of 5 hundredths of an inch (3.6 pt) on every side of each text box.
        float fltMarginHeight = DrawingHelpers.LineDrawer.TwipsToPDFPoint(DiagramExport2.ToTwips(5));
        float fltMarginWidth = DrawingHelpers.LineDrawer.TwipsToPDFPoint(DiagramExport2.ToTwips(5));
        // The heading column is a fixed 150 hundredths of an inch (1.5 in, as in the RTF export's
        // header table), in twips as intWidth is. The caption column takes the rest of intWidth.
        int intTopWidth = DiagramExport2.ToTwips(150);
        float fltWidthHeading = DrawingHelpers.LineDrawer.TwipsToPDFPoint(intTopWidth);
        float fltWidthCaption = DrawingHelpers.LineDrawer.TwipsToPDFPoint(intWidth - intTopWidth);
        // The text box width is the column width minus the padding on both sides.
        float fltHeightHeading = fltWidthHeading - (2 * fltMarginWidth);
        float fltHeightCaption = fltWidthCaption - (2 * fltMarginWidth);
        float fltTextHeight = TextLayoutHelper.FitTextHeight(strHeading, this.textFont, fltHeightHeading, 0);
        // The row uses the taller of the two wrapped texts, so the heading box and the caption box
        // get the same height.
        fltTextHeight = Math.Max(fltTextHeight, TextLayoutHelper.FitTextHeight(strCaption, 
            this.textFont, fltHeightCaption, 0));
        // The box height is the text height plus padding above and below.
        float fltRectHeight = fltTextHeight + (2 * fltMarginHeight);
        // If the row would cross the bottom margin, it moves to a new page and starts at the top
        // margin. A row taller than the whole page is still drawn, starting on the new page.
        if (m_fltVerticalPosition + fltRectHeight > fltCurrentPageBottom)
        {
            StartNewPage(fltCurrentPageTop);
        }

        // Create the background and pen objects
        PDFBrush backgroundBrush = new PDFBrush(new PDFColor(System.Drawing.Color.Black));
        // A 1-point gray pen for the box borders. The text itself is drawn with the black brush.
        PDFPen frontPen = new PDFPen(new PDFColor(System.Drawing.Color.Gray), 1.0f);
        float x = fltCurrentPageLeft;
        float y = m_fltVerticalPosition;
        // The text is inset by the padding from the box's left and top edges.
        m_objCurrentPage.Canvas.DrawTextBox(strHeading, this.textFont, null, backgroundBrush, x + fltMarginWidth,
            y + fltMarginHeight, fltHeightHeading, fltTextHeight, 0, (O2S.Components.PDF4NET.Graphics.Shapes.TextAlign)10, true, 0);
        // Border of the heading column.
        m_objCurrentPage.Canvas.DrawRectangle(frontPen, x, y, fltWidthHeading, fltRectHeight);
        // The caption starts right after the heading column plus its padding.
        m_objCurrentPage.Canvas.DrawTextBox(strCaption, textFont, null, backgroundBrush, x + fltWidthHeading + fltMarginWidth, y + fltMarginHeight,
            fltHeightCaption, fltTextHeight, 0, (O2S.Components.PDF4NET.Graphics.Shapes.TextAlign)10, true, 0);
        // Border of the caption column, which sits to the right of the heading column.
        m_objCurrentPage.Canvas.DrawRectangle(frontPen, x + fltWidthHeading, y, fltWidthCaption, fltRectHeight);

        // The next note is placed directly below this row.
        this.m_fltVerticalPosition += fltRectHeight;
    }

    /// <summary>
    /// Called after diagram header documentation notes have been added to 
    /// the output document.
    /// </summary>
    /// <param name="diagramId">Unique Identifier of the diagram that the 
    /// documentation item belongs to.</param>
    public override void CompleteDiagramHeaderDocumentation(System.Guid diagramId)
    {
        // Let the base class do its work first
        base.CompleteDiagramHeaderDocumentation(diagramId);
    }

    /// <summary>
    /// Called to add a diagram title before a diagram itself is added to 
    /// the print document. This will only be called if the 
    /// DocumentationPosition is set for the diagram.
    /// </summary>
    /// <param name="diagramId">ID of the diagram being exported.</param>
    /// <param name="strTitle">The title of the diagram.</param>
    /// <param name="diagramExport">Diagram export settings.</param>
    public override void AddDiagramTitleBeforeDiagram(System.Guid diagramId, string strTitle,
        ContentLayout diagramExport)
    {
    }

    /// <summary>
    /// Called to add a diagram description before a diagram itself is added to 
    /// the print document. This will only be called if the 
    /// DocumentationPosition is set for the diagram.
    /// </summary>
    /// <param name="diagramId">ID of the diagram being exported.</param>
    /// <param name="strDescription">The description of the diagram.</param>
    /// <param name="diagramExport">Diagram export settings.</param>
    public override void AddDiagramDescriptionBeforeDiagram(System.Guid diagramId,
        string strDescription, ContentLayout diagramExport)
    {
    }

    /// <summary>
    /// Returns a Graphics object that can be used to measure data with.
    /// </summary>
    /// <returns>A Graphics object that can be used to measure data 
    /// with.</returns>
    public override System.Drawing.Graphics GetMeasurementGraphics()
    {
        // The same Graphics instance is returned on every call. ReleaseMeasurementGraphics does
        // nothing, so callers must not dispose it. It is disposed in EndExport or Dispose.
        return this.m_objMeasurementGraphics;
    }

    /// <summary>
    /// Releases the measurement graphics.
    /// </summary>
    /// <param name="objGraphics">Graphics reference returned by GetMeasurementGraphics.</param>
    /// <returns>Nothing</returns>
    public override void ReleaseMeasurementGraphics(System.Drawing.Graphics objGraphics)
    {
    }

    /// <summary>
    /// Called before the start of the rendering of each printed page. The 
    /// service can customize the print page settings by modifying the 
    /// pageSettings parameter. The render area represents the bounds of the 
    /// inside of the page margins and can be fetched from the Control or 
    /// Document object.
    /// </summary>
    /// <param name="pageNumber">Number of page that the system is trying to 
    /// prepare - note that this paramater is not zero based. If you plan on 
    /// providing more than 1 page you can prepare the document up-front and 
    /// validate that you have enough pages by checking this number.</param>
    /// <param name="e">Event arguments that customize the page settings.</param>
    /// <param name="objRenderArea">Size of the render area to be rendered 
    /// into. This Size represents the bounds of the inside of the page 
    /// margins.</param>
    /// <param name="cntSlices">Number of slices for the current item.</param>
    public override void QueryPageSettings(int pageNumber, QueryPageSettingsEventArgs e, Size objRenderArea, int cntSlices)
    {
        // Keep track of the diagram area
        this.OutputPrintController().SetRenderArea(objRenderArea, cntSlices);

        // The render area is recorded on the controller before the base class handles the page
        // settings.
        base.QueryPageSettings(pageNumber, e, objRenderArea, cntSlices);
    }

    /// <summary>
    /// Called before the start of the rendering of each page. The service can customize the print page by modifying the PrintPageEventArgs properties. Typically this involves configuring the PrintPage.HasMorePages and PrintPage.Cancel properties.
    /// </summary>
    /// <param name="pageNumber">The number of the page that the system is trying to prepare.</param>
    /// <param name="e">A System.Drawing.Printing.PrintPageEventArgs that customizes the BeginDiagramPage event.</param>
    /// <returns>A System.Drawing.Printing.PrintPageEventArgs</returns>
    public override PrintPageEventArgs BeginDiagramPage(int pageNumber, PrintPageEventArgs e)
    {
        // No PDF-specific work happens at page start. The preview images are converted in
        // EndDiagramExport.
        return base.BeginDiagramPage(pageNumber, e);
    }

    /// <summary>
    /// Called when an export operation is complete for a single diagram.
    /// </summary>
    /// <param name="diagramId">The Unique Key of the diagram whose output 
    /// device context is about to be Disposed.</param>
    public override void EndDiagramExport(System.Guid diagramId)
    {
        // Let the base class do its work first
        base.EndDiagramExport(diagramId);

        // No controller means no preview pages exist, so no PDF pages are added for this diagram.
        if (this.OutputPrintController() != null)
        {
            // Each preview page image becomes one PDF page, in order.
            PreviewPageInfo[] pages = this.OutputPrintController().GetPreviewPageInfo();

            // The settings are looked up by id, which makes this diagram current again for any
            // documentation that follows.
            DiagramExport2 objCurPageSettings = FindExport(diagramId);
            this.m_objCurControlPage = objCurPageSettings;
            // Remembers the first page added for this diagram, to be the bookmark target.
            PDFPage firstPage = null;

            // Loop through each page info object. For each object we will 
            // add a new page to the PDF document and insert the data.
            foreach (PreviewPageInfo info in pages)
            {
                // Cache some values
                PDFPage newPage;
                float fltXPosition;
                float fltYPosition;
                float fltWidth;
                float fltHeight;

                //Save the image into a memory stream.
                MemoryStream memStream = new MemoryStream();
                // The preview image is copied through PNG into a separate Image, which is added to
                // m_lstDisposableImages. A PNG copy is lossless, so the page content is unchanged.
                info.Image.Save(memStream, ImageFormat.Png);
                // Rewind the stream so FromStream reads from the start.
                memStream.Seek(0, SeekOrigin.Begin);

                //Create a new image from the stream to prevent an Out of Memory exception.
                System.Drawing.Image printImage = System.Drawing.Image.FromStream(memStream);

                // Add the new page to the PDF
                newPage = this.m_objPDFDocument.AddPage();
                // Only the first PDF page of each diagram becomes the bookmark destination.
                if (firstPage == null)
                {
                    firstPage = newPage;
                }
                // Later documentation notes draw onto this page, and StartNewPage copies its size.
                this.m_objCurrentPage = newPage;

                // The page size comes from the diagram's print settings, converted from twips to
                // points.
                newPage.Height = DrawingHelpers.LineDrawer.TwipsToPDFPoint(objCurPageSettings.ControlPageSize.Height);
                newPage.Width = DrawingHelpers.LineDrawer.TwipsToPDFPoint(objCurPageSettings.ControlPageSize.Width);
                // Portrait is set explicitly first, so a landscape setting from earlier cannot
                // carry over.
                newPage.Orientation = PageOrientation.Portrait;
                // Rotate if landscape
                if (objCurPageSettings.ControlPageLandscape)
                {
                    // Landscape swaps the stored width and height, so the page is wider than it is
                    // tall.
                    newPage.Orientation = PageOrientation.Landscape;
                    float fltTemp = newPage.Height;
                    newPage.Height = newPage.Width;
                    newPage.Width = fltTemp;
                }

                // Calc the y position
                fltYPosition = DrawingHelpers.LineDrawer.TwipsToPDFPoint(objCurPageSettings.ControlPageMargins.Top);
                // The image is placed at the top-left margin corner.
                fltXPosition = DrawingHelpers.LineDrawer.TwipsToPDFPoint(objCurPageSettings.ControlPageMargins.Left);
                // Pixel width divided by dpi, times 1440, gives twips, truncated to an int. For
                // example, 1700 px at 200 dpi gives 12240. The dpi is the one the page was drawn at
                // (the PNG copy's is lost: Mono reads it back as 96).
                fltWidth = DrawingHelpers.LineDrawer.TwipsToPDFPoint((int)(printImage.PhysicalDimension.Width * 1440 
                    / info.Image.HorizontalResolution));
                fltHeight = DrawingHelpers.LineDrawer.TwipsToPDFPoint((int)(printImage.PhysicalDimension.Height * 1440 
                    / info.Image.VerticalResolution));
                // The image is drawn into the computed rectangle, using the aspect-ratio mode and
                // the quality value passed here.
                newPage.Canvas.DrawImage(printImage, fltXPosition, fltYPosition, fltWidth, fltHeight,
                    0, (O2S.Components.PDF4NET.Graphics.Shapes.KeepAspectRatio)3
                    , 100L);

                //Release the memory resource.
                memStream.Close();

                // The image is kept alive until Dispose rather than released here, and is disposed
                // there together with all the others.
                m_lstDisposableImages.Add(printImage);

                // Documentation that follows without a page break starts just below the last
                // image.
                m_fltVerticalPosition = fltYPosition + fltHeight;
            }
            // A diagram that produced no preview pages gets no bookmark.
            if (firstPage != null)
            {
                PDFOutline outline = new PDFOutline();
                string labelInfoDescription=objCurPageSettings.LabelInformationDescription1;
                // A null, empty or all-whitespace label falls back to the diagram title.
                if(labelInfoDescription == null || labelInfoDescription.Trim().Length==0)
                {
                     labelInfoDescription = objCurPageSettings.DiagramTitle;
                }
                outline.Title = labelInfoDescription;
                outline.DestinationPage = firstPage;
                // The bookmark points to the top of the diagram's first page.
                outline.TopDestination = 0;
                this.m_objPDFDocument.Outlines.Add(outline);
            }

            //Cleanup
            this.OutputPrintController().ReleasePreviewPages();
            // Clearing the controller here means the next diagram does not see this diagram's
            // preview pages.
            SetPrintController(null);
        }
    }

    /// <summary>
    /// Called before a diagram documentation note is added to the output 
    /// document based on the logical note it represents.
    /// </summary>
    /// <param name="diagramId">Unique Identifier of the diagram that the 
    /// documentation item belongs to.</param>
    /// <param name="intWidth">Width of the note to be added expressed in twips.</param>
    /// <param name="boolCreateNewPage">True if a new page should be inserted; otherwise false</param>
    public override void BeginDiagramDocumentation(System.Guid diagramId, int intWidth
        , bool boolCreateNewPage)
    {
        // Let the base class do its work first
        base.BeginDiagramDocumentation(diagramId, intWidth, boolCreateNewPage);

        // Start a new document
        DrawingHelpers.ResetDocumentInfo();

        // Ensure that we have the default font to use
        using (System.Drawing.Font font = new System.Drawing.Font(StringDecoder
            .DecodeString("\u001B(3;6"), 10.0f))
        {
            this.textFont = new TrueTypeFont(font, false);
        }
        // Without a current page there is nothing to draw on, so a page is forced whatever the
        // caller passed.
        if(this.m_objCurrentPage==null)
        {
            boolCreateNewPage=true;
        }
        if (boolCreateNewPage)
        {
            // Page down to the next page
            this.StartNewPage(DrawingHelpers.LineDrawer.TwipsToPDFPoint(m_objCurControlPage.ControlPageMargins.Top));
        }
        else
        {
            // Continuing on the same page leaves a gap of 10 hundredths of an inch (the print
            // settings' unit, as the columns' 150) below the previous content.
            this.m_fltVerticalPosition += DrawingHelpers.LineDrawer.TwipsToPDFPoint(DiagramExport2.ToTwips(10));
        }
    }

    /// <summary>
    /// Called before a diagram documentation note is added to the output 
    /// document based on the logical note it represents.
    /// </summary>
    /// <param name="strHeading">Heading to be placeed on the note.</param>
    /// <param name="strCaption">Caption to be placed on the note.</param>
    /// <param name="intWidth">Width of the note to be added expressed in twips.</param>
    public override void AddDiagramDocumentationNote(string strHeading
        , string strCaption, int intWidth)
    {
        // Let the base class do its work first
        base.AddDiagramDocumentationNote(strHeading, strCaption, intWidth);

        // Cache some data
        float fltCurrentPageTop = 0;
        float fltCurrentPageLeft = 0;
        float fltCurrentPageBottom = 0;
        if (this.m_objCurControlPage != null)
        {
            fltCurrentPageTop = DrawingHelpers.LineDrawer.TwipsToPDFPoint(this.m_objCurControlPage.ControlPageMargins.Top);
            fltCurrentPageLeft = DrawingHelpers.LineDrawer.TwipsToPDFPoint(this.m_objCurControlPage.ControlPageMargins.Left);
            fltCurrentPageBottom = DrawingHelpers.LineDrawer.TwipsToPDFPoint(this.m_objCurControlPage.ControlPageSize.Height)
                - DrawingHelpers.LineDrawer.TwipsToPDFPoint(this.m_objCurControlPage.ControlPageMargins.Bottom);
        }

        float fltMarginHeight = DrawingHelpers.LineDrawer.TwipsToPDFPoint(DiagramExport2.ToTwips(5));
        float fltMarginWidth = DrawingHelpers.LineDrawer.TwipsToPDFPoint(DiagramExport2.ToTwips(5));
        // The heading column is as wide as the header notes' (40 twips, 2 pt, held no name).
        // Otherwise the layout follows the header-note rules.
        int intTopWidth = DiagramExport2.ToTwips(150);
        float fltWidthHeading = DrawingHelpers.LineDrawer.TwipsToPDFPoint(intTopWidth);
        float fltWidthCaption = DrawingHelpers.LineDrawer.TwipsToPDFPoint(intWidth - intTopWidth);
        float fltHeightHeading = fltWidthHeading - (2 * fltMarginWidth);
        float fltHeightCaption = fltWidthCaption - (2 * fltMarginWidth);
        // The row uses the taller of the wrapped heading and caption, so both boxes are the same
        // height.
        float fltTextHeight = TextLayoutHelper.FitTextHeight(strHeading, this.textFont, fltHeightHeading, 0);
        fltTextHeight = Math.Max(fltTextHeight, TextLayoutHelper.FitTextHeight(strCaption, 
            this.textFont, fltHeightCaption, 0));
        float fltRectHeight = fltTextHeight + (2 * fltMarginHeight);
        // A row that would cross the bottom margin moves to a new page, starting at the top
        // margin.
        if (m_fltVerticalPosition + fltRectHeight > fltCurrentPageBottom)
        {
            StartNewPage(fltCurrentPageTop);
        }

        // Create the background and pen objects
        PDFBrush backgroundBrush = new PDFBrush(new PDFColor(System.Drawing.Color.Black));
        PDFPen frontPen = new PDFPen(new PDFColor(System.Drawing.Color.Gray), 1.0f);
        float x = fltCurrentPageLeft;
        float y = m_fltVerticalPosition;
        m_objCurrentPage.Canvas.DrawTextBox(strHeading, this.textFont, null, backgroundBrush, x + fltMarginWidth,
            y + fltMarginHeight, fltHeightHeading, fltTextHeight, 0, (O2S.Components.PDF4NET.Graphics.Shapes.TextAlign)10, true, 0);
        m_objCurrentPage.Canvas.DrawRectangle(frontPen, x, y, fltWidthHeading, fltRectHeight);
        m_objCurrentPage.Canvas.DrawTextBox(strCaption, textFont, null, backgroundBrush, x + fltWidthHeading + fltMarginWidth, y + fltMarginHeight,
            fltHeightCaption, fltTextHeight, 0, (O2S.Components.PDF4NET.Graphics.Shapes.TextAlign)10, true, 0);
        m_objCurrentPage.Canvas.DrawRectangle(frontPen, x + fltWidthHeading, y, fltWidthCaption, fltRectHeight);

        // The next note starts directly below this row.
        this.m_fltVerticalPosition += fltRectHeight;
    }

    /// <summary>
    /// Called after diagram documentation notes have been added to 
    /// the output document.
    /// </summary>
    /// <param name="diagramId">Unique Identifier of the diagram that the 
    /// documentation item belongs to.</param>
    public override void CompleteDiagramDocumentation(System.Guid diagramId)
    {
        // Let the base class do its work first
        base.CompleteDiagramDocumentation(diagramId);
    }

    /// <summary>
    /// Called when an export operation is complete.
    /// </summary>
    public override void EndExport()
    {
        base.EndExport();

        // The graphics are disposed here and set to null, so Dispose later skips them.
        if (m_objMeasurementGraphics != null)
        {
            m_objMeasurementGraphics.Dispose();
            m_objMeasurementGraphics = null;
        }
    }

    /// <summary>
    /// Release any native resources that the exporter might be using.
    /// </summary>
    public override void Dispose()
    {
        // Destroy the measurement graphics if we have one
        if (this.m_objMeasurementGraphics != null)
        {
            // The null checks let Dispose run after EndExport, or more than once, without
            // disposing twice.
            this.m_objMeasurementGraphics.Dispose();
            this.m_objMeasurementGraphics = null;
        }

        // Destroy the control
        if (this.m_objControl != null)
        {
            this.m_objControl.Dispose();
            this.m_objControl = null;
        }

        //Cleanup
        if (this.OutputPrintController() != null)
        {
            //Cleanup our print preview pages.
            this.OutputPrintController().ReleasePreviewPages();
            // Preview pages still held by the controller are released before the controller is
            // cleared.
            SetPrintController(null);
        }

        //Cleanup images used when creating the PDF
        if(m_lstDisposableImages != null)
        {
            // These are the PNG copies made in EndDiagramExport. They are all disposed here.
            foreach(System.Drawing.Image objImage in m_lstDisposableImages)
            {
                objImage.Dispose();
            }
            m_lstDisposableImages.Clear();
            // Setting the list to null lets a second Dispose skip this block.
            m_lstDisposableImages = null;
        }
        // The document is only dropped from this exporter. Saving it is up to whoever obtained it
        // through GetDocument.
        this.m_objPDFDocument = null;
        base.Dispose();
    }

    #endregion


    #region Private Functions

    /// <summary>
    /// Retrieves the property information for the specified diagram
    /// if it's available.
    /// </summary>
    /// <param name="diagramId">The key to identify a specific diagram</param>
    /// <returns>A DiagramExport2 object that defines the specified diagrams 
    /// page setup settings.</returns>
    protected DiagramExport2 FindExport(System.Guid diagramId)
    {
        // Returns the first entry with a matching id, so a repeated id resolves to the earliest
        // diagram. Returns null when no entry matches.
        foreach (DiagramExport2 objInfo in m_arrControlPageList)
        {
            if (objInfo.DiagramId.Equals(diagramId))
            {
                return objInfo;
            }
        }
        return null;
    }

    /// <summary>
    /// Creates the control print manager that will be used as the print 
    /// controller on the main print document.
    /// </summary>
    /// <returns>The PrintController to use.</returns>
    protected override PrintController CreatePrintController()
    {
        // The controller measures with the exporter's Graphics, so it must be created after
        // BeginExport has set that object.
        return new DiagramPrintController(m_objMeasurementGraphics, true);
    }

    /// <summary>
    /// Creates a new page in the PDF document and resets the 
    /// m_fltVerticalPosition to the passed in value.
    /// </summary>
    /// <param name="fltPos">The new top position of the next page's buffer.
    /// </param>
    protected void StartNewPage(float fltPos)
    {
        //Start a new page
        PDFPage newPage = this.m_objPDFDocument.AddPage();

        // If we have a current page setting, copy it to the new page
        if (m_objCurrentPage != null)
        {
            // A new page copies the size and orientation of the current page, so note pages match
            // the diagram page before them.
            newPage.Height = m_objCurrentPage.Height;
            newPage.Width = m_objCurrentPage.Width;
            newPage.Orientation = m_objCurrentPage.Orientation;
        }
        // Otherwise, look for a default setting
        else if (m_objCurControlPage != null)
        {
            // Without a current page, the size and orientation come from the current diagram's
            // print settings, in points.
            newPage.Height = DrawingHelpers.LineDrawer.TwipsToPDFPoint(m_objCurControlPage.ControlPageSize.Height);
            newPage.Width = DrawingHelpers.LineDrawer.TwipsToPDFPoint(m_objCurControlPage.ControlPageSize.Width);
            newPage.Orientation = PageOrientation.Portrait;
            // Rotate if landscape
            if (m_objCurControlPage.ControlPageLandscape)
            {
                // Landscape swaps the height and width, the same way as the diagram pages.
                newPage.Orientation = PageOrientation.Landscape;
                float fltTemp = newPage.Height;
                newPage.Height = newPage.Width;
                newPage.Width = fltTemp;
            }
        }

        // Move to the new page
        this.m_objCurrentPage = newPage;
        // The caller chooses the start position, normally the top margin in points.
        this.m_fltVerticalPosition = fltPos;
    }

    #endregion


    #region Member Properties

    /// <summary>
    /// Returns the underlying PDFDocument.
    /// </summary>
    public PDFDocument GetDocument()
    {
        return this.m_objPDFDocument;
    }

    /// <summary>
    /// Returns the controlled Print management object as a 
    /// DiagramPrintController.
    /// </summary>
    protected DiagramPrintController OutputPrintController()
    {
        // The cast assumes the base PrintController was built by CreatePrintController. It returns
        // null once SetPrintController(null) has run.
        return (DiagramPrintController)this.PrintController;
    }

    #endregion
}
