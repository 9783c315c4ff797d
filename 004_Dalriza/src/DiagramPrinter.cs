/*
 * Prints a two-column table of title and description, one row for each body note that has a
 * description, beneath a centred title. Update rebuilds the row list, and PositionElements
 * measures each row and stacks the rows from y 0. ComputeTotalPageCount walks those heights to
 * choose each page's y range, and PrintPage draws every row shifted and clipped to that range. The
 * two hashtables, keyed by zero-based page index, hold each page's top and bottom and are shared
 * by page counting and printing. Counting therefore has to follow positioning and come before any
 * page is printed.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Printing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;

using Dalriza.SDB;

using Dalriza.SDB.Sequence;

public class DiagramPrinter : SequenceDiagramPrinter
{
    /// <summary>
    /// Scaled into the label column width, which both row layout and the origin depend on.
    /// </summary>
    public static readonly Colour ScalingFont = DU.Six;

    public DiagramPrinter()
    {
        m_scenarios = new ArrayList();
        m_bodyPages = new Hashtable();
        m_guidelineBottom = new Hashtable();
        int LabelWidth = PerformDUScaling(ScalingFont, false);

        // The origin's x is two label widths plus 10 and its y is 0; DrawHeader centres the title
        // relative to it.
        Initialize(new Size(2 * LabelWidth + 10, 0));
    }

    private Point m_origin;

    /// <summary>
    /// Where the printed table starts: beside the label column.
    /// </summary>
    protected Point Origin
    {
        get { return m_origin; }
    }

    protected void Initialize(Size origin)
    {
        m_origin = new Point(origin.Width, origin.Height);
    }

    protected void Initialize(SizeF scale)
    {
        ScaleFactor = scale;
    }

    private ArrayList m_scenarios;
    private Hashtable m_bodyPages;
    private Hashtable m_guidelineBottom;


    public override void Update(ModelUpdateEventType iType)
    {
        base.Update(iType);

        // Each update resets ScaleFactor to 1 by 1.
        Initialize(new SizeF(1.0f, 1.0f));

        ArrayList list = BodyUI.GetBodies();

        m_scenarios.Clear();			
			
        // Every entry is cast to BodyDocumentationNote; notes with a null or empty description get
        // no row.
        foreach(BodyDocumentationNote elt in list)
        {
            if(elt.Description != null && elt.Description.Length > 0)
            {
                TextPairCell info = new TextPairCell(elt.Title, elt.Description);
                m_scenarios.Add(info);
            }
        }
    }

    /// <summary>
    /// Raises each margin to at least 75 (top and bottom) or 25 (left and right) hundredths of an
    /// inch and keeps larger values, e.g. a top margin of 50 becomes 75, while 100 stays.
    /// </summary>
    public void ApplyMinimumMargins(PageSettings setting)
    {
        Margins margin = new Margins();
        margin.Top =    Math.Max(setting.Margins.Top, 75);
        margin.Bottom = Math.Max(setting.Margins.Bottom, 75);
        margin.Left =   Math.Max(setting.Margins.Left, 25);
        margin.Right =  Math.Max(setting.Margins.Right, 25);

        setting.Margins = margin;
    }

    protected override void PositionElements(PrintDocument doc)
    {
        base.PositionElements(doc);

        this.ApplyMinimumMargins(doc.DefaultPageSettings);

        Size pageSize = GetPageSize(doc.DefaultPageSettings);
        Graphics Graph = GetGraphics();
        int YPosition = 0;

        try
        {
            foreach(TextPairCell info in m_scenarios)
            {
                // The label width is recomputed for each row, and the data column fills the rest
                // of the page less 2, e.g. a page 800 wide with a 150 label gives 648.
                int LabelWidth = PerformDUScaling(ScalingFont, false);
                int DataWidth = pageSize.Width - LabelWidth - 2;

                int Height = info.MeasureHeight(Graph, DefaultDiagramFont, LabelWidth, DataWidth);

                info.RowBounds = new Rectangle(0, YPosition, pageSize.Width, Height);
                info.LeftBounds = new Rectangle(0, YPosition, LabelWidth, Height);
                info.RightBounds = new Rectangle(LabelWidth, YPosition, DataWidth, Height);
                // Rows stack with no gap, so each row's y is the sum of the heights above it.
                YPosition += Height;
            }
        }
        finally
        {
            ReleaseGraphics(Graph);
        }
    }

    /// <summary>
    /// Splits the stacked rows into pages. A row that doesn't fit under the current break closes
    /// the page at the row's top and is tried again on the new page. A row taller than a page that
    /// starts at a page top is cut at whole page heights. E.g. with pages 1000 high and rows of
    /// 400, 700 and 2500, the pages are 0–400, 400–1100, 1100–2100, 2100–3100 and 3100–3600, five
    /// in all.
    /// </summary>
    protected override int ComputeTotalPageCount(PrintDocument doc)
    {
        this.ApplyMinimumMargins(doc.DefaultPageSettings);

        Size pageSize = GetPageSize(doc.DefaultPageSettings);
        int YPosition = 0;
        int FlowPosition = 0;
        int NextBreak = pageSize.Height;

        int Page = 0;

        if(m_scenarios.Count > 0)
        {
            Page = 1;
            // Page 1 starts at y 0; with no rows the count stays 0 and neither table is filled.
            m_bodyPages[0] = FlowPosition;

            bool first = true;
            int i = 0, n = m_scenarios.Count;
            while(i < n)
            {
                TextPairCell element = (TextPairCell)m_scenarios[i];

                // Reads heights set by PositionElements; a cell that was never positioned has
                // height 0.
                if(YPosition + element.RowBounds.Height > NextBreak)
                {
                    // first is true when y is at a page top, so a row that still doesn't fit there
                    // has to be split rather than moved.
                    if(first)
                    {
                        int times = element.RowBounds.Height / pageSize.Height;
                        for(int j = 0; j < times; j++)
                        {
                            m_bodyPages[(int)Page] = NextBreak;
                            YPosition = NextBreak;
                            m_guidelineBottom[Page - 1] = NextBreak;
                            NextBreak += pageSize.Height;
                            Page++;
                        }

                        // Added code so the remainder of the flow element would be
                        // added to next page.
                        YPosition += element.RowBounds.Height % pageSize.Height;

                        if (YPosition == 0) first = true;
                        else first = false;

                        i++;
                    }
                    else
                    {
                        // Closes the current page at this row's top and opens the next page there;
                        // i is not advanced, so the same row is tried again.
                        m_guidelineBottom[Page - 1] = YPosition;

                        m_bodyPages[(int)Page] = YPosition;
                        NextBreak = YPosition + pageSize.Height;
                        first = true;
                        Page++;
                    }
                }
                else
                {
                    YPosition += element.RowBounds.Height;
                    i++;
                    first = false;
                }
            }

            // The last page ends at the bottom of the last row.
            m_guidelineBottom[Page - 1] = YPosition;
        }

        // One page across and Page pages down.
        PrintSize = new Size(1, Page);

        return Page;
    }

    protected override bool PrintPage(int Page, Graphics Graph, PageSettings setting, Rectangle bounds,
                                      Rectangle marginBounds)
    {
        Size pageSize = GetPageSize(setting);

        DrawHeader(Page, PrintSize, Graph, pageSize, bounds, marginBounds, ZLayer.BodyFlow);

        GraphicsState save = Graph.Save();

        try
        {
            // Page is one-based while the tables are zero-based.
            int top = (int)m_bodyPages[Page - 1];
            int bottom = (int)m_guidelineBottom[Page - 1];
            // Shifting up by the page's top and clipping, in world coordinates, to its
            // top-to-bottom range plus one pixel for the closing border lets every row be drawn
            // while only this page's slice shows.
            Graph.TranslateTransform(0, -top);
            Graph.SetClip(new Rectangle(0, top, pageSize.Width, bottom - top + 1),
                          CombineMode.Intersect);
            foreach(TextPairCell info in m_scenarios)
            {
                info.Draw(Graph, DefaultDiagramFont);
            }
        }
        finally
        {
            Graph.Restore(save);
        }

        DrawFooter(Page, PrintSize, Graph, pageSize, bounds, marginBounds, ZLayer.BodyFlow);

        return false;
    }


    // Prints the title at top.
    protected virtual void DrawHeader(int Page, Size adjustedSize, Graphics Graph, Size pageSize,
                                      Rectangle bounds, Rectangle marginBounds, ZLayer Layer)
    {
        GraphicsState save = Graph.Save();

        try
        {
            Rectangle RenderBounds = new Rectangle(Origin.X, Origin.Y, marginBounds.Width,
                                                   marginBounds.Height);

            // The title is the layout title when it is part of the layout, otherwise the text of
            // the first title node, otherwise empty.
            string TitleString = string.Empty;
            if(SequenceDiagram.TitleInLayout())
                TitleString = SequenceDiagram.Title;
            else
            {
                ModelNode element = SequenceDiagram.GetFirstTitle();
                if(element != null)
                    TitleString = element.GetText();
            }

            UnprepareGraphics(Graph, true, true);
            SizeF space = Graph.MeasureString(TitleString, DefaultDiagramFont);

            // Adding 1 before truncating keeps any fractional part of the measured size covered.
            int height = (int)(space.Height + 1);
            int width = (int)(space.Width + 1);

            // Origin.Y is 0, so the first term is negative and the title sits at bounds.Top unless
            // that is negative. Horizontally it is centred over the margin width starting at
            // Origin.X, but never left of bounds.Left.
            int top = Math.Max(RenderBounds.Top - 15 - height, bounds.Top);
            int left = Math.Max(bounds.Left, RenderBounds.Left + (RenderBounds.Width - width) / 2);

            Graph.DrawString(TitleString, DefaultDiagramFont, Brushes.Black, left, top);
        }
        finally
        {
            Graph.Restore(save);
        }
    }
}
