/*
 * Renders a diagram element as a labelled horizontal guideline with a brace running from that
 * guideline down to a flow segment reserved for it. Update builds the text renderer.
 * ComputeContentRectangle measures the text and fixes where the guideline sits (brace_edge), and
 * PositionElements places the text in absolute coordinates. PerformSegmentReservation claims the
 * segment the brace points to, and Draw paints the guideline, text, brace and selection border
 * from that stored state. Later steps read fields that earlier ones set, so layout has to run
 * before drawing for the guideline and text to land where they were measured.
 */
using System.Drawing;
using System.Windows.Forms;

using Dalriza.SDB;

using Dalriza.SDB.Sequence;
using Dalriza.SDB.Diagram;

public class BraceElementView : GuidelinedElementUI, IScenarioBraceLocator
{
    /// <summary>
    /// Passed through Column.PerformDUScaling to give the reserved segment's bottom offset when the
    /// border is transparent.
    /// </summary>
    protected static readonly Colour BraceFont = DU.Five;

    private ContentRenderer m_guideContent;
    private Size m_contentSize;
    /// <summary>
    /// Distance in pixels from Location.Top down to the guideline; ComputeContentRectangle sets it,
    /// and the height queries, the guideline drawing and the brace position read it.
    /// </summary>
    private int brace_edge;
    /// <summary>
    /// Offset of the text inside the element: Width is measured from the left edge, Height from the
    /// top.
    /// </summary>
    private Size m_guideTextOffset;
    private VAlign m_textVAlignment;
    /// <summary>
    /// Segment handle cached from the flow model by PerformSegmentReservation; while it is null,
    /// Draw paints no brace.
    /// </summary>
    private object m_guidelineSegment;

    public BraceElementView()
    {
    }

    /// <summary>
    /// Makes the view of the scenario's name.
    /// </summary>
    public override void Update(ModelUpdateEventType updateType)
    {
        base.Update(updateType);
        // A renderer is made on first use and rebuilt whenever the update type is at or above
        // ModelChange, so model changes get a fresh one while lesser updates reuse it.
        if (Column != null && (m_guideContent == null || updateType >= ModelUpdateEventType.ModelChange))
            m_guideContent = Column.CreateElementUI(string.Empty, this) as ContentRenderer;
        if (m_guideContent != null)
        {
            m_guideContent.Update(updateType);
            // A missing model, or one that isn't a DocumentedElement, gives empty text rather than
            // null.
            m_guideContent.Text = ElementModel == null ? string.Empty : ElementModel.Name;
        }
    }

    /// <summary>
    /// Absolute y of the guideline, e.g. Top 100 with brace_edge 18 gives 118.
    /// </summary>
    public int GetScenarioBraceEndLocation()
    {
        return Location.Top + GetHeightTopToGuideline();
    }

    // This method returns the distance that the control would  
    // require from the guideline to the bottom of its area.
    public override int GetHeightGuidelineToBottom()
    {
        // Together with GetHeightTopToGuideline this splits Location.Height at the guideline, so
        // the two always sum to the full height.
        return Location.Height - brace_edge;
    }

    public override int GetHeightTopToGuideline()
    {
        return brace_edge;
    }

    public override void Draw(Graphics Graph, Rectangle ClipBounds)
    {
        base.Draw(Graph, ClipBounds);

        ElementBase.Appearance2 Look = this.ResolvedAppearance;

        DrawGuidelines(Graph, Look);

        if(m_guideContent != null)
        {
            m_guideContent.Paint(Graph, Look.TextAppearance);
        }

        // The brace needs a reserved segment, the flow model reached through the base class's
        // ElementModel() and a DocumentedElement model; if any of them is missing, the brace is
        // skipped.
        if(m_guidelineSegment != null && ((FlowElementUI) this).ElementModel() != null && ElementModel != null)
        {
            Rectangle CheckRect = Rectangle.Empty;
            // ToProceed picks which layout holds the segment, which side the brace tip starts on
            // and which way the brace faces.
            bool left = ElementModel.ToProceed;

            if (left)
               CheckRect = ((FlowElementUI) this).ElementModel().ScenariosLayer.GetElementBounds(m_guidelineSegment);
            else
               CheckRect = ((FlowElementUI) this).ElementModel().BodyLayout.GetElementBounds(m_guidelineSegment);

            // Empty bounds mean the chosen layout has no rectangle for the segment, so no brace is
            // drawn.
            if (CheckRect != Rectangle.Empty)
            {
                int guidelineDistance = ((FlowElementUI) this).ElementModel().GetComponentOffsetFromTop(this);

                // The brace box spans the segment's width and runs from the guideline down to the
                // element's offset in the flow model, e.g. Top 100, brace_edge 20 and offset 300
                // give a height of 180.
                Rectangle BraceRect =
                    new Rectangle(CheckRect.Left, Location.Top + brace_edge,
                                  CheckRect.Width, 
                                  guidelineDistance - (Location.Top + brace_edge));
                PaintBraceEnding(Graph, 
                                 left ? BraceOrientation.Right : BraceOrientation.Left,
                                 Look.BodyGeometry.BorderColor, Look.TextAppearance,
                                 new Point(left ? Location.Left : Location.Right,
                                           Location.Top + brace_edge),
                                 BraceRect, true);
            }
        }

        // Selection is shown by a border around the text only, drawn last so it sits over the
        // guideline and brace.
        if(IsSelected && m_guideContent != null)
        {
            m_guideContent.DrawBorder(Graph,
                                      DiagramElementUI.DefaultMargin,
                                      DiagramElementUI.DropIndicatorColor);
        }
    }

	public override Rectangle ComputeContentRectangle(Rectangle r)
	{
		// Without a flow model, a column or a renderer made by Update, the element takes no space.
		if(((FlowElementUI) this).ElementModel() != null && Column != null && m_guideContent != null)
		{
			ElementBase.Appearance2 Look = ResolvedAppearance;

			// A null border geometry counts as 1 pixel wide.
			int borderWidth = Look.BorderGeometry.IsNull ? 1 : (int) Look.BorderGeometry.BorderWidth;
			Rectangle txSize = m_guideContent.Layout(Look.TextAppearance, r.Width);
			// Horizontal text offset, e.g. with r.Width 200 and text 120 wide: Center or Default
			// gives 40, Near 2, Far 78; any other value keeps the previous offset.
			switch(Look.TextAppearance.HAlignment)
			{
				case HAlign.Default:
				case HAlign.Center:
					m_guideTextOffset.Width = (r.Width - txSize.Width) /2;
					break;
				case HAlign.Near:
					m_guideTextOffset.Width = 2;
					break;
				case HAlign.Far:
					m_guideTextOffset.Width = r.Width - txSize.Width - 2;
					break;
			}


			int GuideHeight = TruncateToInt(borderWidth);
			int result = 0;
			m_textVAlignment = Look.TextAppearance.VAlignment;
			// Sets where the guideline sits and the total height. With text 16 high and a 1-pixel
			// border: Top puts the guideline at 18 and returns 19. Middle puts it at 7, through
			// the text, and returns 16. Bottom moves the text down 3, puts the guideline at 0 and
			// returns 19.
			switch(Look.TextAppearance.VAlignment)
			{
				case VAlign.Default:
				case VAlign.Top:
					m_guideTextOffset.Height = 0;
					brace_edge = txSize.Height + 2;
					result = txSize.Height + 2 + GuideHeight;
					break;
				case VAlign.Middle:
					m_guideTextOffset.Height = 0;
					brace_edge = (txSize.Height - GuideHeight) / 2;
					result = txSize.Height;
					break;
				case VAlign.Bottom:
					m_guideTextOffset.Height = GuideHeight + 2;
					brace_edge = 0;
					result = GuideHeight + 2 + txSize.Height;
					break;
			}

			// This position is relative to the top of r, since y comes from the offset alone;
			// PositionElements later sets absolute bounds from Location.
			m_guideContent.MoveTo(new Point(r.Left + m_guideTextOffset.Width,
				m_guideTextOffset.Height));

			m_contentSize = txSize.Size;
			// The returned rectangle starts at y 0, leaving vertical placement to the caller.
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

		if(m_guideContent != null)
		{
			// Uses the offset and size stored by ComputeContentRectangle, so that has to run first
			// or the text gets a zero size.
			m_guideContent.SetBounds(new Rectangle(
				new Point(Location.Left + m_guideTextOffset.Width,
					Location.Top + m_guideTextOffset.Height), m_contentSize));
			m_guideContent.PositionElements();
		}
	}

	public override void LoadInputForm(ControlPage form, long session)
	{
		if(form is DocumentedElementEditor)
		{
			DocumentedElementEditor Guide = (DocumentedElementEditor) form;
			// Forms of any other type are left untouched.
			Guide.LoadElement(this.ElementModel);
		}
	}

	public override bool IsCompatibleItemType(long typeOfChild)
	{
		// Item type 10, the same value ItemType returns, is accepted; other types fall back to the
		// base rule.
		switch (typeOfChild)
		{
		    case 10L:
		        return true;
		}
		return base.IsCompatibleItemType(typeOfChild);
	}

    public override void PerformSegmentReservation()
    {
        DocumentedElement scen = this.ElementModel;
        if (scen != null && Column != null)
        {
            ElementBase.Appearance2 Look = this.ResolvedAppearance;


            int bottomOffset;
            // The bottom offset is the scaled BraceFont value when the border is transparent,
            // otherwise the scaled border width.
            if (Look.BorderGeometry.Value.Transparent)
            {
                bottomOffset = Column.PerformDUScaling(BraceFont, false);
            }
            else
            {
                bottomOffset = Column.PerformDUScaling(Look.BorderGeometry.Value.BorderWidth, false);
            }

            // The segment is allocated under the model's ID, and its handle is kept for Draw,
            // which looks its bounds up again on each paint.
            if (((FlowElementUI) this).ElementModel() != null)
            {
                ((FlowElementUI) this).ElementModel().AllocateBodyFlowSegment(scen.ID, bottomOffset);

                m_guidelineSegment = ((FlowElementUI) this).ElementModel().GuidelineSegment;
            }
        }

    }

	#region Internal implementation --------------------------------

    /// <summary>
    /// The cast truncates toward zero, e.g. 2.7 becomes 2.
    /// </summary>
    protected int TruncateToInt(float scale)
    {
        return (int)scale;
    }

    // Line up the braces on the side.
    /// <summary>
    /// Paints the brace's end beside the scenario: a brace from the tip to the box.
    /// </summary>
    protected void PaintBraceEnding(Graphics graph, BraceOrientation orientation, DiagramColor color, ContentLayout text, Point tip, Rectangle box, bool secondary)
    {
        // A null colour falls back to black.
        LayoutElement.DrawBrace(graph, orientation, color == null ? Color.Black : color.GetColor(), null, tip, box, secondary);
    }

    protected void DrawGuidelines(Graphics Graph, ElementBase.Appearance2 Look)
    {
        //  Paint the lines that go across in order to mask the lines of other component faces.
        int YPosition = Location.Top + brace_edge;

        Pen pen = Look.BodyGeometry.CreateBorderPen();
        Pen backPen;

        // Nested finally blocks dispose both pens even when a draw call throws.
        try
        {
            backPen = Look.BodyGeometry.CreatePen(Look.BodyGeometry.BackColor.GetColor());
            try
            {
                // The background-colour pass goes down first and the border pen draws over it at
                // the same y, so the guideline ends up in border colour.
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

    /// <summary>
    /// Hides the base member with a typed view that is null when the element isn't a
    /// DocumentedElement; code needing the flow model casts to FlowElementUI to reach the base's
    /// ElementModel() instead.
    /// </summary>
    public new DocumentedElement ElementModel
    {
        get { return Element as DocumentedElement;}
    }

    public override long ItemType
    {
        get
        {
            // DocumentedElementEditor.CreateElementFromItemType maps this same value to a new
            // DocumentedElement.
            return 10L;
        }
    }
	#endregion
}
