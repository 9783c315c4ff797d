/*
 * Renders a BarElement as a label with two close horizontal guidelines, laid out and drawn in the
 * same order as the brace view. Update builds the text renderer, and ComputeContentRectangle
 * measures the text and sets brace_edge, the y of the upper guideline. PositionElements places the
 * text, and Draw paints both lines, the text and the selection border. Unlike the brace view it
 * draws no brace, and it reserves a segment with no ID or offset.
 */
using System.Drawing;
using System.Windows.Forms;

using Dalriza.SDB;

using Dalriza.SDB.Sequence;
using Dalriza.SDB.Diagram;

public class DoubleBarElementView : FlowElementUI, IBarElement
{
    private ContentRenderer m_guideContent;
    private Size m_contentSize;
    /// <summary>
    /// Distance from Location.Top to the upper of the two guidelines.
    /// </summary>
    private int brace_edge;
    private Size m_guideTextOffset;

    public DoubleBarElementView()
    {
		
    }

    public override void Update(ModelUpdateEventType updateType)
    {
        base.Update(updateType);
        // Rebuilt on first use or at ModelChange and above; the text comes from Element.Text and
        // is empty when there is no element.
        if (Column != null && (m_guideContent == null || updateType >= ModelUpdateEventType.ModelChange))
            m_guideContent = Column.CreateElementUI(string.Empty, this) as ContentRenderer;
        if (m_guideContent != null)
        {
            m_guideContent.Update(updateType);
            m_guideContent.Text = Element == null ? string.Empty : Element.Text;
        }
    }

    public int GetScenarioBraceEndLocation()
	{
		// Absolute y of the upper guideline.
		return Location.Top + brace_edge;
	}

    public override void PerformSegmentReservation()
    {
        // A segment is reserved only when the flow model exists.
        if (((FlowElementUI) this).ElementModel() != null)
        {
            ((FlowElementUI) this).ElementModel().AllocateSegment();
        }
    }

    public override bool IsCompatibleItemType(long typeOfChild)
    {
        switch (typeOfChild)
        {
            // Accepts item types 9 and 11, the latter being this view's own ItemType.
            case 9L:
            case 11L:
                return true;
            default:
                return base.IsCompatibleItemType(typeOfChild);
        }
    }


    #region Internal implementation --------------------------------

    /// <summary>
    /// Height the pair of lines needs, e.g. a border width of 1 gives 4: two 1-pixel lines with a
    /// gap of 2, matching the step in DrawDoubleGuidelines.
    /// </summary>
    protected int ComputeSpacing(float scale)
    {
        return (int)(2 * scale + 2);
    }

    // Line up the braces on the side.
    protected void DrawDoubleGuidelines(Graphics Graph, ElementBase.Appearance2 Look)
    {
        //  Paint the lines that go across in order to mask the lines of other component faces.
        int YPosition = Location.Top + brace_edge;

        Pen pen = Look.BodyGeometry.CreateBorderPen();
        Pen backPen;

        // Nested finally blocks dispose both pens even if drawing throws.
        try
        {
            backPen = Look.BodyGeometry.CreatePen(Look.BodyGeometry.BackColor.GetColor());
            try
            {
                // Each line is painted in background colour first and then in border colour over
                // it.
                DrawingHelpers.LineDrawer.PaintHorizontalLine(Graph, backPen, Location.Left, YPosition, Location.Right, YPosition);
                DrawingHelpers.LineDrawer.PaintHorizontalLine(Graph, pen, Location.Left, YPosition, Location.Right, YPosition);

                // The second line sits 2 plus the pen width below the first, e.g. 3 pixels lower
                // for a 1-pixel pen.
                YPosition += (2 + (int) pen.Width);

                DrawingHelpers.LineDrawer.PaintHorizontalLine(Graph, backPen, Location.Left, YPosition, Location.Right, YPosition);
                DrawingHelpers.LineDrawer.PaintHorizontalLine(Graph, pen, Location.Left, YPosition, Location.Right, YPosition);
            }
            finally
            {
                if (backPen != null) backPen.Dispose();
            }
        }
        finally
        {
            if (pen != null) pen.Dispose();
        }
    }

    public override void Draw(Graphics Graph, Rectangle ClipBounds)
    {
        base.Draw(Graph, ClipBounds);

        ElementBase.Appearance2 Look = this.ResolvedAppearance;

        DrawDoubleGuidelines(Graph, Look);

        if (m_guideContent != null)
        {
            m_guideContent.Paint(Graph, Look.TextAppearance);
        }
        // The selection border surrounds only the text and is drawn last.
        if (IsSelected && m_guideContent != null)
        {
            m_guideContent.DrawBorder(Graph,
                                      DiagramElementUI.DefaultMargin,
                                      DiagramElementUI.DropIndicatorColor);
        }
    }

    public override Rectangle ComputeContentRectangle(Rectangle r)
    {
        // Without a flow model, a column or a renderer, the element takes no space.
        if (((FlowElementUI) this).ElementModel() != null && Column != null && m_guideContent != null)
        {
            ElementBase.Appearance2 Look = ResolvedAppearance;

            int borderWidth = Look.BorderGeometry.IsNull ? 1 : (int) Look.BorderGeometry.BorderWidth;
            Rectangle txSize = m_guideContent.Layout(Look.TextAppearance, r.Width);
            // Center or Default centres the text in r, Near indents it by 2, and Far leaves 2 at
            // the right; other values keep the previous offset.
            switch (Look.TextAppearance.HAlignment)
            {
                case HAlign.Default:
                case HAlign.Center:
                    m_guideTextOffset.Width = (r.Width - txSize.Width) / 2;
                    break;
                case HAlign.Near:
                    m_guideTextOffset.Width = 2;
                    break;
                case HAlign.Far:
                    m_guideTextOffset.Width = r.Width - txSize.Width - 2;
                    break;
            }


            int GuideHeight = ComputeSpacing(borderWidth);
            int result = 0;
            // With text 16 high and a 1-pixel border (GuideHeight 4): Top puts the upper line at
            // 18 and returns 22. Middle puts it at 6 and returns 16, so the lines cross the text.
            // Bottom moves the text down 6, puts the lines at 0 and returns 22.
            switch (Look.TextAppearance.VAlignment)
            {
                case VAlign.Default:
                case VAlign.Top:
                    m_guideTextOffset.Height = 0;
                    brace_edge = txSize.Height + 2;
                    result = txSize.Height + 2 + GuideHeight;
                    break;
                case VAlign.Middle:
                    m_guideTextOffset.Height = 0;
                    brace_edge = (txSize.Height - GuideHeight)/2;
                    result = txSize.Height;
                    break;
                case VAlign.Bottom:
                    m_guideTextOffset.Height = GuideHeight + 2;
                    brace_edge = 0;
                    result = GuideHeight + 2 + txSize.Height;
                    break;
            }

             // This position is relative to the top of r; PositionElements sets absolute bounds
             // later.
             m_guideContent.MoveTo(new Point(r.Left + m_guideTextOffset.Width,
                                              m_guideTextOffset.Height));

            m_contentSize = txSize.Size;
            return new Rectangle(new Point(r.Left, 0), new Size(r.Width, result));
        }
        else
            return Rectangle.Empty;
    }

    public override Size MinimumRequiredSize()
    {
        return Size.Empty;
    }


    public override void PositionElements()
    {
        base.PositionElements();

        if (m_guideContent != null)
        {
            // Needs the offset and size from ComputeContentRectangle, so layout has to run first.
            m_guideContent.SetBounds(new Rectangle(
                                                                 new Point(Location.Left + m_guideTextOffset.Width,
                                                                           Location.Top + m_guideTextOffset.Height),
                                                                 m_contentSize));
            m_guideContent.PositionElements();
        }
    }

    public override void LoadInputForm(ControlPage form, long session)
    {
        // Pages other than BarEditorPage are ignored.
        BarEditorPage aForm = form as BarEditorPage;
        if (aForm != null)
        {
           aForm.Reload(this.ElementModel);
        }
    }


    public override long ItemType
    {
        get
        {
            return 11L;
        }
    }

    /// <summary>
    /// Typed view of Element; null when it isn't a BarElement.
    /// </summary>
    public new BarElement ElementModel
    {
        get { return Element as BarElement;}
    }

    #endregion
}
