/*
 * Drives the printing and print preview of a diagram document through a System.Drawing
 * PrintDocument, and gives diagram elements the view context they lay out and draw against.
 * AttachDocument subscribes the print handlers. BeginPrintHandler refreshes the model, positions
 * elements and counts pages on a temporary measurement graphics. PrintPageHandler then sets each
 * page's graphics as current, offsets and scales it, and calls PrintPage once per page until the
 * count is reached. Derived classes supply the real layout, page count and page drawing through
 * the virtual hooks, which here do nothing or return zero or false.
 */
using System;
using System.Drawing;
using System.Drawing.Printing;
using Dalriza.SDB;
using Dalriza.SDB.Types;
using Dalriza.SDB.Diagram;

public class DiagramPrintBase : IDiagramView, IDisposable
{
	public void Dispose()
	{
		// Finalization is suppressed before Dispose(true) runs, so the finalizer's Dispose(false)
		// path, which releases nothing, is never reached after an explicit dispose.
		GC.SuppressFinalize(this);
		Dispose(true);
	}

	public DiagramPrintBase()
	{
		mUIFactory = new UIFactory();
		mScaleFactor = new SizeF(1f, 1f);
		// The virtual hook runs after the factory and unit scale are set, so a derived override
		// can register element UIs with mUIFactory.
		InitializeUIFactory();
	}

	~DiagramPrintBase()
	{
		Dispose(false);
	}
	
	static DiagramPrintBase()
	{
		// One opaque white background colour is built once and shared by every instance through
		// IDiagramView.DiagramBackgroundColor.
		mBackgroundColor = new DiagramColor();
		mBackgroundColor.Set(Color.White);
		mBackgroundColor.Alpha = Alpha.Opaque;
	}
	
	public virtual void Update(ModelUpdateEventType pUpdateType) 
	{
		if (mDiagram != null)
		{
			// Page size is copied from the diagram on every update, so a later FitMarginsToPage
			// compares against the current diagram size.
			PageSize = mDiagram.Size;
			
			try
			{
				DrawingHelpers.Initialize();
				System.Drawing.Font newFont =
					new System.Drawing.Font(mDiagram.DefaultFontName,
					                        mDiagram.DefaultFontSize);
				DefaultDiagramFont = newFont;
			}
			catch
			{
				// The fallback font is built only for sizes from 6 to just over 24 points; outside
				// that range DefaultDiagramFont keeps its previous value.
				if (mDiagram.DefaultFontSize >= 6 && mDiagram.DefaultFontSize <= (24 + 0.1f))
				{
					System.Drawing.Font newFont =
						new System.Drawing.Font(StringDecoder.DecodeString("\u001B(3;6"),
						                        mDiagram.DefaultFontSize);
					DefaultDiagramFont = newFont;
				}
			}
		}
	}

	public void SetModel(DocumentInfoBase pDiagram) 
	{
		mDiagram = pDiagram;
	
		// A null model is stored without an update, so PageSize and the default font keep whatever
		// the last non-null model set.
		if (pDiagram != null)
			Update(ModelUpdateEventType.InitialUpdate);
	}

	/// <summary>
	/// Sets the font to be used for elements without fonts.
	/// </summary>
	/// <param name="pFont"></param>
	public void SetDefaultFont(System.Drawing.Font pFont)
	{
		// Unlike the DefaultDiagramFont setter, this replaces the font without disposing the
		// previous one.
		defaultFont = pFont;
	}

	/// <summary>
	/// Sets the printDocument object for use with printing and print preview.
	/// </summary>
	/// <param name="pDoc"></param>
	public void AttachDocument(System.Drawing.Printing.PrintDocument pDoc)
	{
		printDocument = pDoc;
		pDoc.BeginPrint +=
			new PrintEventHandler(BeginPrintHandler);
		pDoc.EndPrint +=
			new PrintEventHandler(EndPrintHandler);
		pDoc.QueryPageSettings +=
			new QueryPageSettingsEventHandler(QueryPageSettingsHandler);
		pDoc.PrintPage +=
			new PrintPageEventHandler(PrintPageHandler);
	}

	/// <summary>
	/// Removes event handlers from the given PrintDocument object.
	/// </summary>
	/// <param name="pDoc"></param>
	public void DetachDocument(PrintDocument pDoc)
	{
		// Removal works with freshly built delegates because delegates with the same target and
		// method compare equal.
		pDoc.BeginPrint -=
			new PrintEventHandler(BeginPrintHandler);
		pDoc.EndPrint -=
			new PrintEventHandler(EndPrintHandler);
		pDoc.QueryPageSettings -=
			new QueryPageSettingsEventHandler(QueryPageSettingsHandler);
		pDoc.PrintPage -=
			new PrintPageEventHandler(PrintPageHandler);

		// The stored document is cleared only when it is the one being detached, so detaching some
		// other document leaves the attached one in place.
		if (printDocument == pDoc)
			printDocument = null;
	}

	public LayoutElement CreateElementUI(Element2 pElement, LayoutElement pParentUI)
	{
		// A null result from the factory is returned as is, with no context or parent set.
		LayoutElement newUI = mUIFactory.CreateElementUI(pElement);
		if (newUI != null)
		{
			newUI.SetContext(this);
			newUI.Parent = pParentUI;
		}
		return newUI;
	}

	public LayoutElement CreateElementUI(string pElementKey, LayoutElement pParentUI)
	{
		LayoutElement newUI = mUIFactory.CreateElementUI(pElementKey);
		if (newUI != null)
		{
			newUI.SetContext(this);
			newUI.Parent = pParentUI;
		}
		return newUI;
	}
	
	public int PerformDUScaling(Colour pDM, bool pArbitraryField)
	{
		// The cast truncates, so a base-100 value of 1.234 gives 123, not 123.4.
		int result =
			(int)(pDM.GetBase100Value() * 100);

		return result;
	}

	public Colour PerformDUScaling(int pDM, bool pArbitraryField)
	{
		// Dividing by 100 makes 250 become a Colour of 2.5 in DMUnit.Inches.
		Colour result = new Colour(
			(double)pDM / 100.0, DMUnit.Inches);

		return result;
	}
	
	public virtual System.Drawing.Graphics GetGraphics()
	{
		// While a print callback has set the current graphics, that same object is returned;
		// otherwise each call builds a new prepared measurement graphics, and null comes back when
		// no document is attached.
		if (mGraphics != null)
		{
			return mGraphics;
		}
		else if (printDocument != null)
		{
			System.Drawing.Graphics printerGraphics =
				CreateMeasurementGraphics();
			this.PrepareForPrint(printerGraphics);
			return printerGraphics;
		}
		return null;
	}
	
	public virtual void ReleaseGraphics(System.Drawing.Graphics g)
	{
		// The current print graphics belongs to the print callback and is left alone; any other
		// graphics obtained from GetGraphics is disposed here.
		if (g == mGraphics) return;
		g.Dispose();
	}
	
	/// <summary>
	/// The printer's measurement graphics; where the runtime cannot make one (Mono has no
	/// PrinterSettings.CreateMeasurementGraphics), a graphics at the printer's resolution.
	/// </summary>
	private System.Drawing.Graphics CreateMeasurementGraphics()
	{
		try
		{
			return printDocument.PrinterSettings.CreateMeasurementGraphics();
		}
		catch (NotImplementedException)
		{
			Bitmap bitmap = new Bitmap(1, 1);
			PrinterResolution resolution = printDocument.DefaultPageSettings.PrinterResolution;
			// The resolution is applied only when both axes are positive, so the bitmap otherwise
			// keeps its default resolution.
			if (resolution.X > 0 && resolution.Y > 0)
				bitmap.SetResolution(resolution.X, resolution.Y);
			return System.Drawing.Graphics.FromImage(bitmap);
		}
	}
	
	protected void PrepareForPrint(System.Drawing.Graphics pGraphics)
	{
		PrepareGraphics(pGraphics, true, true);
	}
	
	protected virtual void PrepareGraphics(System.Drawing.Graphics g, bool pTranslateToPageOffset, bool pScaleToCurrentZoom)
	{
		if (pTranslateToPageOffset)
		{
			// The translation is applied before any scaling, so PrintOffset is in the graphics'
			// unscaled units.
			g.TranslateTransform(
				PrintOffset.X, PrintOffset.Y);
		}

		// In preview each axis is scaled by 100 over its DPI; at DpiX 600 the x scale is 100/600,
		// about 0.167. A zero DPI skips this to avoid dividing by zero.
		if (IsPreview && g.DpiX != 0 && g.DpiY != 0)
		{
			g.ScaleTransform(
				100.0f / g.DpiX,
				100.0f / g.DpiY
			);
		}

		if (pScaleToCurrentZoom)
		{
			// Zoom is applied last, so with a ScaleFactor of 0.5 a diagram length of 200 draws as
			// 100 after the other transforms.
			g.ScaleTransform(
				ScaleFactor.Width, ScaleFactor.Height);
		}
	}
	
	/// <summary>
	/// Reverses zoom first, then the preview DPI scale, then translation, in the opposite order to
	/// PrepareGraphics.
	/// </summary>
	protected virtual void UnprepareGraphics(System.Drawing.Graphics g, bool pTranslateToPageOffset, bool pScaleToCurrentZoom)
	{
		if (pScaleToCurrentZoom)
		{
			g.ScaleTransform(
				1.0f / ScaleFactor.Width, 1.0f / ScaleFactor.Height);
		}
		if (IsPreview && g.DpiX != 0 && g.DpiY != 0)
		{
			g.ScaleTransform(
				g.DpiX / 100.0f,
				g.DpiY / 100.0f
			);
		}
		if (pTranslateToPageOffset)
		{
			g.TranslateTransform(
				-PrintOffset.X,
				-PrintOffset.Y);
		}
	}
	
	protected virtual int ComputeTotalPageCount(System.Drawing.Printing.PrintDocument pPrintDocument)
	{
		return 0;
	}
	
	protected virtual void BeginPrintHandler(object sender, PrintEventArgs e)
	{
		// The model is refreshed first, so the page size and default font are current before
		// elements are positioned.
		Update(ModelUpdateEventType.ModelChange);

		System.Drawing.Graphics printGraphics =
			CreateMeasurementGraphics();
		try
		{
			PrepareForPrint(printGraphics);
			// Making the measurement graphics current means GetGraphics returns it during
			// PositionElements and ComputeTotalPageCount instead of creating another one.
			SetCurrentGraphics(printGraphics);
			
			PositionElements(printDocument);
			
			pageCount = ComputeTotalPageCount(printDocument);
			
			// With the base ComputeTotalPageCount, which returns 0, every print job is cancelled
			// here unless a derived class overrides it.
			if (pageCount == 0)
			{
				e.Cancel = true;
			}
		}
		finally
		{
			SetCurrentGraphics(null);
			printGraphics.Dispose();
		}
		
		// Pages are numbered from 1; PrintPageHandler counts up from here.
		currentPage = 1;
	}

	protected virtual void EndPrintHandler(object sender, PrintEventArgs e)
	{
	}
	
	protected virtual void QueryPageSettingsHandler(object sender, QueryPageSettingsEventArgs e)
	{
		FitMarginsToPage(e.PageSettings);
	}

	protected virtual void PrintPageHandler(object sender, PrintPageEventArgs e)
	{
		mCurrentPageEvent = e;
		try
		{
			SetCurrentGraphics(e.Graphics);
			
			// Offsets must be worked out before PrepareForPrint, because that call translates by
			// PrintOffset.
			DetermineMarginOffsets(
				e.Graphics, e.PageSettings, e.PageBounds, e.MarginBounds);
			
			PrepareForPrint(e.Graphics);
			
			// Line antialiasing is switched off for preview and on for real printing, and the
			// finally block restores the previous setting even if PrintPage throws.
			bool oldAntiAliasing = DrawingHelpers.LineDrawer.AntiAliasing;
			if (IsPreview)
			{
				DrawingHelpers.LineDrawer.AntiAliasing = false;
			}
			else
			{
				DrawingHelpers.LineDrawer.AntiAliasing = true;
			}
			try
			{
				// A true result from PrintPage cancels the job; the base PrintPage returns false.
				e.Cancel = PrintPage(currentPage, e.Graphics,
				                     e.PageSettings, e.PageBounds,
				                     e.MarginBounds);
			}
			finally
			{
				DrawingHelpers.LineDrawer.AntiAliasing = oldAntiAliasing;
			}
			
			SetCurrentGraphics(null);
			
			// With pageCount 3, pages 1 and 2 set HasMorePages and advance currentPage, and page 3
			// ends the job.
			if (currentPage >= pageCount)
			{
				e.HasMorePages = false;
			}
			else
			{
				e.HasMorePages = true;
				currentPage++;
			}
		}
		finally
		{
			mCurrentPageEvent = null;
		}
	}

	protected void FitMarginsToPage(PageSettings settings)
	{
		Size sz = GetPageSize(settings);
		
		// Each margin is reduced by half the shortfall and clamped at 0. For a diagram 1500 wide
		// and a printable width of 1300, diff is 100, so left and right margins of 100 both become
		// 0.
		if (sz.Width < PageSize.Width)
		{
			int diff = (PageSize.Width - sz.Width) / 2;
			
			settings.Margins.Left =
				Math.Max(0, settings.Margins.Left - diff);
			settings.Margins.Right =
				Math.Max(0, settings.Margins.Right - diff);
		}
		
		if (sz.Height < pageSize.Height)
		{
			int diff = (PageSize.Height - sz.Height) / 2;
			
			settings.Margins.Top =
				Math.Max(0, settings.Margins.Top - diff);
			settings.Margins.Bottom =
				Math.Max(0, settings.Margins.Bottom - diff);
		}
	}

	/// <summary>
	/// Calculates the amount that a Graphics object's origin has been
	/// translated during printing. The margin offset determines the
	/// horizontal and vertical offset from the upper left corner of
	/// the printed may that the origin is to be placed. TO provide full
	/// access to the entire page.
	/// </summary>
	/// <param name="g"></param>
	/// <param name="pPageSettings"></param>
	protected virtual void DetermineMarginOffsets(
		System.Drawing.Graphics g, PageSettings pPageSettings,
		Rectangle pPageBounds, Rectangle pMarginBounds)
	{
		Size printableArea =
			GraphicsMetrics.MeasurePrintableArea(g);

		// Each offset is the margin edge less the measured printable-area size, clamped at 0. A
		// left margin of 100 and a measured width of 25 give an X offset of 75.
		printOffset.X = Math.Max(
			0, pMarginBounds.Left - printableArea.Width);
		printOffset.Y = Math.Max(
			0, pMarginBounds.Top - printableArea.Height);
	}
    
	protected virtual bool PrintPage(int pPageNo, System.Drawing.Graphics pGraphics, PageSettings pPageSettings, Rectangle pPageBounds, Rectangle pPrintableBounds)
	{
		return false;
	}
	
	protected virtual void PositionElements(PrintDocument pPrintDocument)
	{
	}

	protected virtual void InitializeUIFactory()
	{
	}
	
	/// <summary>
	/// Printable size in diagram units. Example: paper 850 wide, margins 100 each, scale 0.5 gives
	/// (850-200)/0.5 = 1300.
	/// </summary>
	protected virtual Size GetPageSize(PageSettings pageSettings)
	{
		Size paper = DiagramExport2.GetPaperSize(pageSettings);
		int width = paper.Width;
		int height = paper.Height;

		// The subtraction is done before the division by ScaleFactor, so the margins are in the
		// paper's units and only the remaining area is converted to diagram units.
		width -= pageSettings.Margins.Left;
		width -= pageSettings.Margins.Right;

		height -= pageSettings.Margins.Top;
		height -= pageSettings.Margins.Bottom;
		
		width = (int)(width / ScaleFactor.Width);
		height = (int)(height / ScaleFactor.Height);
		
		return new Size(width, height);
	}
	
	public virtual System.Drawing.Font CreateDiagramFont(string pFontName, float pSize, System.Drawing.FontStyle pStyle)
	{
		DrawingHelpers.Initialize();
		return new System.Drawing.Font(
			pFontName, pSize, pStyle, GraphicsUnit.Point);
	}
	
	/// <summary>
	/// Returns the size of the font in points.
	/// </summary>
	/// <param name="pFont"></param>
	/// <returns></returns>
	public virtual float GetSizeInPoints(System.Drawing.Font pFont)
	{
		return pFont.SizeInPoints;
	}

	public Rectangle Rectangle
	{
		get
		{
			return bounds;
		}
		set
		{
			bounds = value;
		}
	}

	DiagramColor IDiagramView.DiagramBackgroundColor
	{
		get
		{
			return mBackgroundColor;
		}
	}
	
	public DocumentInfoBase Diagram
	{
		get
		{
			return mDiagram;
		}
		set
		{
			mDiagram = value;
		}
	}

	public System.Drawing.Font DefaultDiagramFont
	{
		get
		{
			return defaultFont;
		}
		set
		{
			// Assigning a different font disposes the old one, so a font given here becomes owned
			// by this view and must not be disposed by the caller.
			if (value != defaultFont)
			{
				if (defaultFont != null)
				{
					defaultFont.Dispose();
				}
				defaultFont = value;
			}
		}
	}

	public UIFactory ElementFactory
	{
		get
		{
			return mUIFactory;
		}
		set
		{
			mUIFactory = value;
		}
	}
	
	public SizeF ScaleFactor
	{ 
		get
		{
			return mScaleFactor;
		}
		set
		{
			mScaleFactor = value;
		}
	}
	
	public bool IsPreview
	{
		get
		{
			return mIsPreview;
		}
		set
		{
			mIsPreview = value;
		}
	}
	
	public virtual bool IsPrinting
	{
		get
		{
			// The base view always reports that it is printing.
			return true;
		}
	}
	
	public virtual bool ShowReferenceIndicators
	{
		get
		{
			return false;
		}
	}

	protected System.Drawing.Graphics CurrentGraphics
	{
		get
		{
			return mGraphics;
		}
	}

	protected void SetCurrentGraphics(System.Drawing.Graphics pGraphics)
	{
		mGraphics = pGraphics;
	}

	/// <summary>
	/// Set by DetermineMarginOffsets on each page and used by PrepareGraphics and UnprepareGraphics
	/// for the translation.
	/// </summary>
	protected System.Drawing.Point PrintOffset
	{
		get
		{
			return printOffset;
		}
		set
		{
			printOffset = value;
		}
	}

	protected System.Drawing.Printing.PrintPageEventArgs PrintArgs
	{
		get
		{
			// Holds the current page's event arguments only while PrintPageHandler runs, and is
			// null at other times.
			return mCurrentPageEvent;
		}
		set
		{
			mCurrentPageEvent = value;
		}
	}

	protected System.Drawing.Size PageSize
	{
		get
		{
			return pageSize;
		}
		set
		{
			pageSize = value;
		}
	}
	
	public virtual bool IsElementUICut(LayoutElement elementUI)
	{
		return false;
	}

	protected virtual void Dispose(bool pDisposeAll)
	{
		if (pDisposeAll)
		{
			// Only the explicit dispose path releases the default font.
			if (defaultFont != null)
			{
				defaultFont.Dispose();
				defaultFont = null;
			}
		}
	}
	
	static DiagramColor mBackgroundColor;
	DocumentInfoBase mDiagram;
	UIFactory mUIFactory;
	System.Drawing.SizeF mScaleFactor;
	protected System.Drawing.Point printOffset;
	/// <summary>
	/// Diagram size taken from the model in Update, in the same units GetPageSize returns.
	/// </summary>
	protected System.Drawing.Size pageSize;
	protected Rectangle bounds;
	protected System.Drawing.Font defaultFont;
	/// <summary>
	/// Page being printed, counted from 1 and compared with pageCount after each page.
	/// </summary>
	protected int currentPage;
	protected int pageCount;
	protected PrintDocument printDocument;
	Graphics mGraphics;
	System.Drawing.Printing.PrintPageEventArgs mCurrentPageEvent;
	bool mIsPreview;
}
