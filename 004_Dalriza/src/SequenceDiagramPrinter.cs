/*
 * Lays out and prints a sequence diagram page by page: a title, a description, a header and a body
 * of flow elements, each drawn by an element UI built through a factory of model-to-UI mappings.
 * Update creates or refreshes those UIs, PositionElements stacks them vertically and sizes the
 * whole diagram into Rectangle, and ComputeTotalPageCount cuts the body into slots stored in
 * BodyPrintInfo and sets PrintSize to the column-by-row page grid. Layout and counting must run in
 * that order before PrintPage, which draws each page once per z-layer and adds a footer on the
 * Header layer.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Printing;
using Dalriza.SDB;
using Dalriza.SDB.Sequence;
using Dalriza.SDB.Diagram;
using Dalriza.SDE;

/// <summary>
/// Renderer for printing and previewing the Diagram object.
/// </summary>
public class SequenceDiagramPrinter : DiagramPrintBase, IDiagramElementUI
{
    #region S0.0

	#region Local variables

    /// <summary>
    /// Created in Update from a factory key registered to SequenceDiagramView in
    /// InitializeUIFactory; null until Update runs with a diagram.
    /// </summary>
    private SequenceDiagramView titleElementPrinter = null;

    private NoteElement descriptionElementPrinter = null;

	private ElementGroupUI m_diagramHeaderPrinter = null;

    private BodyElementUI m_diagramBodyPrinter = null;

    /// <summary>
    /// One slot per row of pages, filled by ComputeTotalPageCount and read when body pages are
    /// printed and offsets computed.
    /// </summary>
    private SlotList bodyPrintInfo = null;

    /// <summary>
    /// Width is the number of page columns and Height the number of page rows.
    /// </summary>
    private Size printSize = Size.Empty;

    private bool shouldDisplayFooter = true;

	#endregion
    
    #region Constructors

    public SequenceDiagramPrinter()
	{
		// Header and body printers exist from construction, so lookups and layout have objects
		// before the first Update; Update replaces them once a diagram is set.
		m_diagramHeaderPrinter = new ElementGroupUI();
		m_diagramHeaderPrinter.SetParent(this);

		m_diagramBodyPrinter = new BodyElementUI();
		m_diagramBodyPrinter.SetParent(this);
	}

	#endregion

	public override void Update(ModelUpdateEventType t)
	{
		base.Update (t);

		if (SequenceDiagram != null)
		{
			// Any event at or above ModelChange rebuilds the UI from the model, and lesser events
			// only refresh the existing one; the same rule applies to all four printers.
			if (titleElementPrinter == null || t >= ModelUpdateEventType.ModelChange)
			{
                // The cast expects the factory to return the SequenceDiagramView registered under
                // this same key.
                titleElementPrinter = (SequenceDiagramView)CreateElementUI(StringDecoder.DecodeString("\t?+/?49?\u001E3;=(;7\u000E3.6?"), null);
			}
			if (titleElementPrinter != null)
			{
                titleElementPrinter.Update(t);
			}

            if (descriptionElementPrinter == null || t >= ModelUpdateEventType.ModelChange)
            {
                descriptionElementPrinter = (NoteElement)CreateElementUI(StringDecoder.DecodeString("\t?+/?49?\u001E3;=(;7\u001E?)9(3*.354"), null);
            }
            if (descriptionElementPrinter != null)
            {
                descriptionElementPrinter.Update(t);
            }

			if (m_diagramHeaderPrinter == null || t >= ModelUpdateEventType.ModelChange)
			{
				m_diagramHeaderPrinter = (ElementGroupUI)CreateElementUI(SequenceDiagram.Header, null);
			}
			if (m_diagramHeaderPrinter != null)
			{
				m_diagramHeaderPrinter.Update(t);
			}

			if (m_diagramBodyPrinter == null || t >= ModelUpdateEventType.ModelChange)
			{
				m_diagramBodyPrinter = (BodyElementUI)CreateElementUI(SequenceDiagram.Body, null);
			}
			if (m_diagramBodyPrinter != null)
			{
				m_diagramBodyPrinter.Update(t);
			}
		}
	}	

    public virtual void LinkStatusChanged(DiagramElementUI elementPrinter, DiagramLinkAction action)
    {
    }

	/// <summary>
	/// Locates the Deisgner for a diagram element.
	/// </summary>
	/// <param name="element"></param>
	/// <returns></returns>
    public DiagramElementUI GetMatchingElementUI(DiagramElement element)
	{
		// Header elements are looked up as ElementData and body elements as ElementBase; an
		// element that is neither gets null.
		if (element.IsHeaderElement)
		{
			return m_diagramHeaderPrinter.GetMatchingElementUI((ElementData)element);
		}
		else if (element.IsBodyElement)
		{
			return m_diagramBodyPrinter.GetMatchingElementUI((ElementBase)element);
		}

		return null;
	}
	
    protected int ConvertPageToReferenceFrame(int page)
    {
        // Gives a page's row within its column of pages, from 1 to the row count; e.g. with 3 rows
        // page 5 gives ((5 - 1) % 3) + 1 = 2. PrintSize must be set first, since a zero height
        // divides by zero.
        int frameIndex = ((page - 1) % this.printSize.Height) + 1;
        return frameIndex;
    }

	protected override void PositionElements(PrintDocument document)
	{
		Size pageSize = GetPageSize(document.DefaultPageSettings);
		Rectangle bounds = new Rectangle(0, 0, 0, 0);
        this.Rectangle = Rectangle.Empty;

		// First, we must calculate swimlane widths
		int leftWidthAdded = 0;
		int rightWidthAdded = 0;
		
		if (m_diagramBodyPrinter != null)
		{
            // The body is laid out first because its side widths decide how much width the title
            // and header get.
            m_diagramBodyPrinter.Layout();
			
			leftWidthAdded += m_diagramBodyPrinter.LeftControlWidth;
            leftWidthAdded += m_diagramBodyPrinter.LeftUnassignedWidth;

			rightWidthAdded += m_diagramBodyPrinter.RightControlWidth;
            rightWidthAdded += m_diagramBodyPrinter.RightUnassignedWidth;
		}
		
        int totalWidth = pageSize.Width;
        // E.g. page width 800 with 60 on the left and 40 on the right leaves 800 - 101 = 699.
        totalWidth -= leftWidthAdded + rightWidthAdded + 1;

		int topHeight = 0;
        int top = 0;
		
		Rectangle tempBounds;
        if (titleElementPrinter != null && this.ShouldDisplayTitle)
		{
			// The title starts at y=0 across the centre width; whatever Bounds holds after its
			// PositionElements call sets where the description starts, and its bottom plus a
			// 15-unit gap sets where the header starts.
			tempBounds = new Rectangle(leftWidthAdded, 0, totalWidth, 1);
            titleElementPrinter.Bounds = tempBounds;
            titleElementPrinter.PositionElements();
            top = titleElementPrinter.Bounds.Bottom;
            topHeight = titleElementPrinter.Bounds.Bottom + 15;
			bounds.Height = Math.Max(bounds.Height, titleElementPrinter.Bounds.Bottom);
		}

        if (descriptionElementPrinter != null && this.ShouldDisplayDescription)
        {
            // The description starts at the title's bottom, or at 0 with no title, and when shown
            // its bottom plus 15 replaces the header's start.
            tempBounds = new Rectangle(leftWidthAdded, top, totalWidth, 1);
            descriptionElementPrinter.Bounds = tempBounds;
            descriptionElementPrinter.PositionElements();
            topHeight = descriptionElementPrinter.Bounds.Bottom + 15;
            bounds.Height = Math.Max(bounds.Height, descriptionElementPrinter.Bounds.Bottom);
        }

		Size minSize;
		int swimlaneWidthAdded;
		if (m_diagramHeaderPrinter != null)
		{
			minSize = m_diagramHeaderPrinter.MinimumRequiredSize();
			// The header is never narrower than its minimum width, so it can exceed the page and
			// need more columns.
			swimlaneWidthAdded = Math.Max(totalWidth, minSize.Width);
			
			m_diagramHeaderPrinter.Bounds = new Rectangle(leftWidthAdded, topHeight, swimlaneWidthAdded, minSize.Height);
			bounds.Width = Math.Max(bounds.Width, m_diagramHeaderPrinter.Bounds.Width);
			
			m_diagramHeaderPrinter.PositionElements();
			bounds.Height = Math.Max(bounds.Height, m_diagramHeaderPrinter.Bounds.Height);
		}							
		
		if (m_diagramBodyPrinter != null)
		{
			minSize = m_diagramBodyPrinter.MinimumRequiredSize();

			// The body sits one unit under the header and spans both side areas plus the header
			// width; this reads the header's bounds, so a header printer is required here.
			m_diagramBodyPrinter.Bounds = new Rectangle(0, m_diagramHeaderPrinter.Bounds.Bottom + 1, leftWidthAdded + m_diagramHeaderPrinter.Bounds.Width + rightWidthAdded, minSize.Height);
			bounds.Width = Math.Max(bounds.Width, m_diagramBodyPrinter.Bounds.Width);

			m_diagramBodyPrinter.PositionElements();
			bounds.Height = Math.Max(bounds.Height, m_diagramBodyPrinter.Bounds.Bottom);				

			// Get the actual boundaries (may have extended passed the bottom of the window)
			Rectangle actualBounds = m_diagramBodyPrinter.GetBounds();

			bounds.Height = Math.Max(bounds.Height, actualBounds.Bottom);
			bounds.Width = Math.Max(bounds.Width, actualBounds.Right);
		}

		this.Rectangle = bounds;
	}

	/// <summary>
	/// The diagram is cut into pages: as many columns of pages as its width needs, and a row of pages
	/// for each slot of the body, the part of it that fits on a page between the heads and the footer,
	/// ending between two of its flow elements.
	/// </summary>
	protected override int ComputeTotalPageCount(PrintDocument document)
	{
		// Measures the footer with CurrentGraphics, so this must run while a print pass has set
		// it.
		Size pageSize = GetPageSize(document.DefaultPageSettings);
		// Ceiling of width over page width, at least 1; e.g. width 1500 on 700-wide pages gives
		// (1500 + 699) / 700 = 3.
		int columns = Math.Max(1, (this.Rectangle.Width + pageSize.Width - 1) / Math.Max(1, pageSize.Width));
		// The footer's room under the slot: its height and gap as DrawFooter measures them, unzoomed.
		int footer = (int)(((int)(CurrentGraphics.MeasureString(Diagram.GetPageNumberDisplay(1, 1), DefaultDiagramFont).Height + 1) + 5) / ScaleFactor.Height);
		// Height left below the body's top after the footer room, at least 1; e.g. page 1000, body
		// top 120 and footer 25 give 855.
		int slot = Math.Max(1, pageSize.Height - m_diagramBodyPrinter.Bounds.Top - footer);
		int rows = 0;
		this.BodyPrintInfo = new SlotList();
		// Rows start at the body's top and go on until y passes the diagram's bottom, always
		// making at least one row; each pass stores one full-width slot.
		for (int y = m_diagramBodyPrinter.Bounds.Top; rows == 0 || y < this.Rectangle.Bottom; rows++)
		{
			// The slot ends above the first flow element (a message with its label) that would cross its bottom.
			int height = slot;
			foreach (DiagramElementUI child in m_diagramBodyPrinter.SubElementUIs)
			{
				FlowElementUI flow = child as FlowElementUI;
				// Only displayable, non-free flow elements that start below y and end past the
				// slot cut it. Top > y keeps each height at least 1, so y always advances. E.g. y
				// 120, slot 855, a message from 900 to 1000 cuts the slot to 780.
				if (flow != null && flow.IsDisplayable && !flow.IsFreeLayout && flow.Bounds.Top > y && flow.Bounds.Bottom > y + slot)
					height = Math.Min(height, flow.Bounds.Top - y);
			}
			this.BodyPrintInfo.Add(0, y, this.Rectangle.Width, height, rows, true, false);
			y += height;
		}
		this.PrintSize = new Size(columns, rows);
		// E.g. 3 columns and 2 rows give 6 pages.
		return columns * rows;
	}

	protected override bool PrintPage(int currentPage, Graphics g, PageSettings settings, Rectangle marginBounds, Rectangle printBounds)
	{
		// The page is drawn once per z-layer in this order, so each later layer paints over the
		// earlier ones.
		this.PrintPage(currentPage, g, settings, marginBounds, printBounds, ZLayer.Background);
		this.PrintPage(currentPage, g, settings, marginBounds, printBounds, ZLayer.Swimlane);
		this.PrintPage(currentPage, g, settings, marginBounds, printBounds, ZLayer.Guideline);
		this.PrintPage(currentPage, g, settings, marginBounds, printBounds, ZLayer.Header);
		this.PrintPage(currentPage, g, settings, marginBounds, printBounds, ZLayer.Lifeline);
		this.PrintPage(currentPage, g, settings, marginBounds, printBounds, ZLayer.BodyFlow);
		this.PrintPage(currentPage, g, settings, marginBounds, printBounds, ZLayer.BodyFree);
        
        return false;
    }

	protected bool PrintPage(int page, Graphics g, PageSettings settings, Rectangle marginBounds, Rectangle printBounds, ZLayer zLayer)
	{
		Size pageSize = this.GetPageSize(settings);
        // top is passed to both header and body drawing; it starts at the header's top and becomes
        // 0 where room for the title or description is kept.
        int top = m_diagramHeaderPrinter.Bounds.Top;

		if (page == 1)
		{
            // On page 1 the title and description are drawn on the Header layer, and room is kept
            // for them.
            if (titleElementPrinter != null && this.ShouldDisplayTitle)
			{
                if (zLayer == ZLayer.Header)
                {
                    titleElementPrinter.Draw(g, Rectangle.Empty);
                }
				top = 0;
			}
            if (descriptionElementPrinter != null && this.ShouldDisplayDescription)
            {
                if (zLayer == ZLayer.Header)
                {
                    descriptionElementPrinter.Draw(g, Rectangle.Empty);
                }
                top = 0;
            }
		}
		else
		{
            // Later pages repeat only the title, never the description.
            if (titleElementPrinter != null && this.ShouldDisplayTitle && zLayer == ZLayer.Header)
			{
                titleElementPrinter.Draw(g, Rectangle.Empty);
			}
			
            // A page in row 1 of its column keeps the full title area like page 1; other pages
            // keep just the title: e.g. header top 120 and title bottom 40 give 120 - 40 - 15 =
            // 65, never below 0.
            if (this.ConvertPageToReferenceFrame(page) == 1)
			{
                if ((titleElementPrinter != null && this.ShouldDisplayTitle) ||
                    (descriptionElementPrinter != null && this.ShouldDisplayDescription))
				{
					top = 0;
				}
			}
            else if (titleElementPrinter != null && this.ShouldDisplayTitle)
            {
                top = m_diagramHeaderPrinter.Bounds.Top - titleElementPrinter.Bounds.Bottom - 15;
				top = Math.Max(0, top);
            }
		}			
		
		// Header and body draw their slice for this.currentPage within the page grid, using the
		// same top.
		m_diagramHeaderPrinter.DrawClipped(this.currentPage, this.printSize, g, 
            pageSize, top, zLayer);

        m_diagramBodyPrinter.PrintPage(this.currentPage, this.printSize, g,
            pageSize, this.BodyPrintInfo, top, zLayer);

		// Tying the footer to the Header layer draws it once per page.
		if (zLayer == ZLayer.Header)
		{
			DrawFooter(this.currentPage, this.printSize, g, 
                pageSize, marginBounds, printBounds, zLayer);
		}

		return false;
	}

	/// <summary>
	/// Calculates the left offset that is required for the specified page.
	/// </summary>
	/// <param name="page">The page to use in the calculation.</param>
	/// <returns>The left 'x' value of the origin point for the specified page.</returns>
    protected int ComputeOffsetForPage(int page)
    {
        // top is the header's top for a row-1 page showing a title or description, the title's
        // bottom plus 15 on other pages with a title, and 0 otherwise.
        int top = 0;
        int currentPageInRefFrame = this.ConvertPageToReferenceFrame(page);
        if (currentPageInRefFrame == 1)
        {
            if (titleElementPrinter != null && this.ShouldDisplayTitle)
            {
                top = HeaderUI.Bounds.Top;
            }
            if (descriptionElementPrinter != null && this.ShouldDisplayDescription)
            {
                top = HeaderUI.Bounds.Top;
            }
        }
        else
        {
            if (titleElementPrinter != null && this.ShouldDisplayTitle)
            {
                top = titleElementPrinter.Bounds.Bottom + 15;
            }
        }

        int left = m_diagramBodyPrinter.ComputeOffsetForPage(page, this.PrintSize, this.BodyPrintInfo, top);
        // The body printer's offset for the page plus the header height and top;
        // QueryPageSettingsHandler hands this to the window.
        return left + m_diagramHeaderPrinter.Bounds.Height + top;
    }

    #region Factory Support
	/// <summary>
	/// Registers the mapping of all diagram elements to their Designers.
	/// </summary>
	protected override void InitializeUIFactory()
	{
        // Keys are model names or types; Update's title and description keys match two of these,
        // and the empty-string key maps to ContentRenderer.
        UIFactory factory = this.ElementFactory;

		factory.RegisterMapping("DiagramElement", typeof(ElementView));
		factory.RegisterMapping("ListElement", typeof(ContentRenderer));
		factory.RegisterMapping(string.Empty, typeof(ContentRenderer));
        factory.RegisterMapping("CollectionElement", typeof(ElementGrid));
		factory.RegisterMapping(StringDecoder.DecodeString("\t?+/?49?\u001E3;=(;7\u000E3.6?"), typeof(SequenceDiagramView));
		factory.RegisterMapping(StringDecoder.DecodeString("\t?+/?49?\u001E3;=(;7\u001E?)9(3*.354"), typeof(NoteElement));
		factory.RegisterMapping(StringDecoder.DecodeString("\u0012?;>?(\u001F4,3(547?4."), typeof(LifelineUI));
		factory.RegisterMapping(StringDecoder.DecodeString("\u001E59/7?4.;.354\u00145.?"), typeof(AnnotationElementUI));
		factory.RegisterMapping(typeof(SequenceHeader), typeof(ElementGroupUI));
		factory.RegisterMapping(typeof(ObjectElement), typeof(LifelineUI2));
		factory.RegisterMapping(typeof(ActorElement), typeof(MessageUI));
		factory.RegisterMapping(typeof(SimpleElement), typeof(SimpleElementUI));
		factory.RegisterMapping(typeof(ClassElement), typeof(DataTipContext));
		factory.RegisterMapping(typeof(ElementData), typeof(ElementUI));
		factory.RegisterMapping(typeof(ValueElement), typeof(MessageElementUI2));
		factory.RegisterMapping(typeof(SequenceBody), typeof(BodyElementUI));
		factory.RegisterMapping(typeof(LifelineDefinition), typeof(LifelineNodeItem));
		factory.RegisterMapping(typeof(ActionElement), typeof(MessageElementUI));
		factory.RegisterMapping(StringDecoder.DecodeString("\u00185>#\u00163<?634?"), typeof(Lifeline2));
		factory.RegisterMapping(StringDecoder.DecodeString("\u00185>#\u00163<?634?)"), typeof(LifelineSetUI));
		factory.RegisterMapping(StringDecoder.DecodeString("\u001D/3>?634?"), typeof(Guideline2));
		factory.RegisterMapping(StringDecoder.DecodeString("\u00145.?\t?=7?4."), typeof(BlankDiagramElement));
		factory.RegisterMapping(StringDecoder.DecodeString("\u001D/..?(\t?=7?4."), typeof(ElementStripLayout));
		factory.RegisterMapping(typeof(TextCaption), typeof(ReservedSegment));
		factory.RegisterMapping(typeof(BlockStart), typeof(OperationShape));
		factory.RegisterMapping(typeof(BlockEnd), typeof(BlockEndView));
		factory.RegisterMapping(typeof(Attribute2), typeof(AttributeShape));
		factory.RegisterMapping(typeof(FrameElement), typeof(FrameElementView));
		factory.RegisterMapping(typeof(DocumentedElement), typeof(BraceElementView));
		factory.RegisterMapping(typeof(BarElement), typeof(DoubleBarElementView));
		factory.RegisterMapping(typeof(NoteElement2), typeof(NoteView));
		factory.RegisterMapping(typeof(FreeNote), typeof(FreeNoteView));
		factory.RegisterMapping(typeof(RelationshipDefinition), typeof(RelationshipItem));
		factory.RegisterMapping(typeof(MessageDefinition), typeof(MessageItem));
		factory.RegisterMapping(typeof(ReferenceMarkerModel), typeof(ReferenceMarkerElement));
		factory.RegisterMapping(typeof(TimerSet), typeof(TimerSetView));
		factory.RegisterMapping(typeof(TimerReset), typeof(TimerResetView));
		factory.RegisterMapping(typeof(TimerSignal), typeof(TimerSignalView));
		factory.RegisterMapping(typeof(Activation), typeof(LifelineGuideElement));
		factory.RegisterMapping(typeof(ResolvedMessage), typeof(StartEndpointElement));
		factory.RegisterMapping(typeof(EndMessage), typeof(EndEndpointElement));
		factory.RegisterMapping(typeof(MessageBase), typeof(EndpointElement));
	}
	#endregion				

	protected virtual void DrawFooter(int page, Size pageSize, Graphics g, Size printSize, 
        Rectangle marginBounds, Rectangle printBounds, ZLayer zLayer)
	{
		// State is saved and restored in finally, so undoing the diagram transform here cannot
		// affect later drawing.
		GraphicsState saveState = g.Save();
		try
		{
			// The printed area in the page's units, at the margins' corner where PrepareGraphics put the diagram.
			Rectangle tempBounds =
				new Rectangle(this.Rectangle.X + PrintOffset.X, this.Rectangle.Y + PrintOffset.Y, printBounds.Width, printBounds.Height);

			// The pageSize parameter receives PrintSize, the column-by-row grid, so this is
			// columns times rows.
			int totalPages = pageSize.Width * pageSize.Height;
			string location = Diagram.GetPageNumberDisplay(page, totalPages);
			string version = Diagram.GetVersionDisplay(page, totalPages);
			string date = Diagram.GetDateDisplay(page, totalPages);

			UnprepareGraphics(g, true, true);

			SizeF textSize;
			int height;
			int width;
			int top;
			int left;

			textSize = g.MeasureString(location, DefaultDiagramFont);
			height = (int)(textSize.Height + 1);
			width = (int)(textSize.Width + 1);
			
			// Each line sits 5 below the printed area but never past the bottom margin; e.g. area
			// bottom 900, margin bottom 1000 and text height 15 give min(905, 985) = 905.
			top = Math.Min(tempBounds.Bottom + 5, marginBounds.Bottom - height);
			left = Math.Max(marginBounds.Left, tempBounds.Left);

			g.DrawString(location, DefaultDiagramFont, Brushes.Black, left, top);

			textSize = g.MeasureString(version, DefaultDiagramFont);
			height = (int)(textSize.Height + 1);
			width = (int)(textSize.Width + 1);
			
			top = Math.Min(tempBounds.Bottom + 5, marginBounds.Bottom - height);
			// Centred over the printed area: left 50, width 700 and text 100 give 50 + 300 = 350;
			// Max keeps it inside the left margin.
			left = Math.Max(marginBounds.Left, tempBounds.Left + (tempBounds.Width - width)/2);

			g.DrawString(version, DefaultDiagramFont, Brushes.Black, left, top);

			textSize = g.MeasureString(date, DefaultDiagramFont);
			height = (int)(textSize.Height + 1);
			width = (int)(textSize.Width + 1);
			
			top = Math.Min(tempBounds.Bottom + 5, marginBounds.Bottom - height);
			// Right-aligned with a 2-unit gap, but never left of the margin.
			left = Math.Max(marginBounds.Left, tempBounds.Right - width - 2);

			g.DrawString(date, DefaultDiagramFont, Brushes.Black, left, top);
		}
		finally
		{
			g.Restore(saveState);
		}
	}

	#region Convenience Properties
	/// <summary>
	/// Gets or sets the <see cref="EditContext"/> object associated with this <see cref="SequenceDiagramPrinter"/>.
	/// </summary> 
	public virtual EditContext SequenceDiagram
	{
		// An explicit cast: a Diagram of another type throws InvalidCastException, and a null
		// Diagram returns null.
		get { return (EditContext)Diagram; }
		set { Diagram = value; }
	}

	/// <summary>
	/// The <see cref="ElementGroupUI"/> of the <see cref="SequenceDiagramPrinter"/>.
	/// </summary>
	public virtual ElementGroupUI HeaderUI
	{
		get { return m_diagramHeaderPrinter; }
	}

	/// <summary>
	/// The <see cref="BodyElementUI"/> object of the <see cref="SequenceDiagramPrinter"/>
	/// object.
	/// </summary>
	public virtual BodyElementUI BodyUI
	{
		get { return m_diagramBodyPrinter; }
	}

	/// <summary>
	/// Virtual so the export printer can add its flag; layout, page drawing and offsets all read
	/// these through the properties.
	/// </summary>
	public virtual bool ShouldDisplayTitle
	{
		get { return SequenceDiagram.ShouldDisplayTitle(); }
	}

    public virtual bool ShouldDisplayDescription
    {
        get { return SequenceDiagram.ShouldDisplayDescription(); }
    }

	public virtual bool ShouldDisplayFooter
	{
		get { return this.shouldDisplayFooter; }
		set { this.shouldDisplayFooter = value; }
	}

    public virtual bool DisplayElementDocumentationDataTips
    {
        get { return false; }
    }

    /// <summary>
    /// Set by ComputeTotalPageCount; ConvertPageToReferenceFrame reads the field behind it.
    /// </summary>
    protected virtual Size PrintSize
	{
		get
		{
			return this.printSize;
		}
		set
		{
			this.printSize = value;
		}
	}

    protected virtual SlotList BodyPrintInfo
    {
        get
        {
            return this.bodyPrintInfo;
        }
        set
        {
            this.bodyPrintInfo = value;
        }
    }
	#endregion		
    #endregion Section S0.0
}
