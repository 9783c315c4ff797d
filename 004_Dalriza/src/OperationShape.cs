/*
 * Draws a block (BlockStart) as a brace beside a lifeline, with a text label. Update finds the
 * lifeline of the block's Source, refreshes the label view and resets the cached segment bottom.
 * ComputeContentRectangle places the label beside the lifeline, and PositionElements moves it to
 * the final top. After layout, PerformSegmentReservation reserves a length on a lifeline, and Draw
 * reads that reservation back by the same key to draw the brace. PrimaryFlag picks the block's own
 * lifeline rather than the owner lifeline, TertiaryFlag picks the left side, and SecondaryFlag is
 * passed to the brace drawing; each flag reads as true when there is no model.
 */
using System.Drawing;
using System.Drawing.Drawing2D;
using Dalriza.SDB;
using Dalriza.SDB.Diagram;

public class OperationShape : GuidelinedElementUI
{
    /// <summary>
    /// Used when the block's Length is negative: 0.25 of Colour.INCH for a primary block, 0.125 for
    /// the others.
    /// </summary>
    protected static readonly Colour DefaultActiveLength;
    protected static readonly Colour DefaultPassiveLength;
    /// <summary>
    /// Lifeline of the block's source, set in Update. While it is null, drawing, layout and
    /// reservation are skipped and IsDisplayable is false.
    /// </summary>
    protected Lifeline2 lifeline;
    private ElementView labelView;
    private Size textSize;
    /// <summary>
    /// Bottom of the brace, fetched from the owner lifeline on the first Draw and cached. Update
    /// sets it back to -1 so the next Draw asks again.
    /// </summary>
    private int segmentBottom;
    protected bool isPinned;
    /// <summary>
    /// Top-left of the reference indicator: X comes from ComputeContentRectangle and Y from
    /// PositionElements.
    /// </summary>
    protected Point referenceOrigin;

    static OperationShape()
    {
        DefaultActiveLength = Colour.Create(0.25, Colour.INCH);
        DefaultPassiveLength = Colour.Create(0.125, Colour.INCH);
    }

    /// <summary>
    /// Once the lifelines have their range, the block reserves its segment, which its brace then marks.
    /// </summary>
    public override void PostLayoutProcessing(Rectangle parent)
    {
        base.PostLayoutProcessing(parent);
        // Reservation uses the lifeline found in Update, so a block without one reserves nothing.
        PerformSegmentReservation();
    }

    public override void Draw(Graphics g, Rectangle clip)
    {
        base.Draw(g, clip);
        // Nothing of the block is drawn until a lifeline, a model and a diagram exist.
        if (lifeline != null && base.ElementModel != null && Diagram != null)
        {
            ElementBase.Appearance2 appearance = ResolvedAppearance;
            bool left = HasTertiaryFlag;
            int offset = 0;
            if (ElementModel != null)
            {
                // The scaled Offset pushes the brace away from the lifeline: left blocks shift
                // left by it, the others shift right.
                offset = Diagram.PerformDUScaling(ElementModel.Offset, false);
            }
            // The segment is looked up with the same key and side used by
            // PerformSegmentReservation, on the lifeline that reserved it: the block's own for a
            // primary block, otherwise the owner lifeline.
            object key = SegmentReservationKey;
            if (key != null)
            {
                Rectangle segment = Rectangle.Empty;
                if (HasPrimaryFlag)
                {
                    segment = lifeline.GetReservedSegment(left, key);
                }
                else
                {
                    segment = OwnerLifeline.GetReservedSegment(left, key);
                }
                // An empty rectangle means no reservation was found, so no brace is drawn.
                if (segment != Rectangle.Empty)
                {
                    // The brace runs from the top of the body element's bounds down to the segment
                    // bottom. For example, top 120 and bottom 180 give a brace 60 high, at the
                    // segment's left and width.
                    int guidelineTop = ((LayoutElement)base.ElementModel()).Bounds.Top;
                    int bottom = guidelineTop;
                    // A value of -1 or less means nothing is cached. Without an owner lifeline,
                    // the bottom stays equal to the top, so the brace is zero high.
                    if (segmentBottom <= -1)
                    {
                        if (OwnerLifeline != null)
                        {
                            segmentBottom = OwnerLifeline.GetSegmentBottom(this);
                            bottom = segmentBottom;
                        }
                    }
                    else
                    {
                        bottom = segmentBottom;
                    }
                    Rectangle braceBounds = new Rectangle(segment.Left, guidelineTop, segment.Width, bottom - guidelineTop);
                    if (left)
                    {
                        braceBounds.Offset(-offset, 0);
                    }
                    else
                    {
                        braceBounds.Offset(offset, 0);
                    }
                    // The brace points to the lifeline's origin X at the guideline top.
                    LayoutElement.DrawBrace(g, left ? BraceOrientation.Left : BraceOrientation.Right, appearance.Accent.Color, appearance.Border, new Point(lifeline.Origin.X, guidelineTop), braceBounds, HasSecondaryFlag);
                }
            }

            // A label counts only when its text is non-empty; otherwise an indicator stands in for
            // it when the diagram shows reference indicators.
            bool hasLabel = labelView != null && !PathValidator.IsEmpty(labelView.Text);
            if (labelView != null)
            {
                labelView.Paint(g, appearance.LabelStyle.Format);
            }
            if (!hasLabel && Diagram.ShowReferenceIndicators)
            {
                Rectangle indicator = new Rectangle(referenceOrigin, new Size(8, 8));
                using (GraphicsPath path = new GraphicsPath())
                {
                    DrawingHelpers.LineDrawer.AddIndicator(path, indicator);
                    // The indicator is filled yellow inside its own path and outlined with the
                    // border pen after the clip is restored, so later drawing is not clipped.
                    GraphicsState state = g.Save();
                    try
                    {
                        g.SetClip(path, CombineMode.Intersect);
                        BackgroundPainter painter = new BackgroundPainter();
                        painter.Fill.Color = Color.Yellow;
                        BackgroundPainter.Paint(g, painter, indicator, Diagram.DiagramBackgroundColor);
                    }
                    finally
                    {
                        g.Restore(state);
                    }
                    using (Pen pen = appearance.Border.CreatePen())
                    {
                        g.DrawPath(pen, path);
                    }
                }
                if (IsSelected)
                {
                    // Selection handles are centred on the indicator's four corners, moving right,
                    // down, then left.
                    int margin = DiagramElementUI.DefaultMargin;
                    Point location = indicator.Location;
                    location.Offset(-(margin / 2), -(margin / 2));
                    Rectangle handle = new Rectangle(location, new Size(margin, margin));
                    Brush brush = new SolidBrush(DiagramElementUI.DropIndicatorColor);
                    g.FillRectangle(brush, handle);
                    handle.Offset(indicator.Width, 0);
                    g.FillRectangle(brush, handle);
                    handle.Offset(0, indicator.Height);
                    g.FillRectangle(brush, handle);
                    handle.Offset(-indicator.Width, 0);
                    g.FillRectangle(brush, handle);
                }
            }
            // A selected block with a label view also gets a frame around the label, even when the
            // indicator was drawn.
            if (IsSelected && labelView != null)
            {
                LayoutElement.DrawSelectionFrame(g, labelView.Bounds, DiagramElementUI.DefaultMargin, DiagramElementUI.DropIndicatorColor);
            }
        }
    }

    /// <summary>
    /// Finds the block's lifeline and makes the view of its label.
    /// </summary>
    public override void Update(Dalriza.SDB.ModelUpdateEventType updateType)
    {
        base.Update(updateType);
        BlockStart block = ElementModel;
        BodyElementUI body = ((FlowElementUI)this).ElementModel();
        // A missing model or body element leaves the block with no lifeline.
        lifeline = (block == null || body == null) ? null : body.FindLifeline(block.Source);
        // The label view is built once and rebuilt only for ModelChange or stronger updates; its
        // text always follows the block's Text.
        if (Diagram != null && (labelView == null || updateType >= Dalriza.SDB.ModelUpdateEventType.ModelChange))
            labelView = Diagram.CreateElementUI(ResourceLookup.GetString("TXTND001"), this) as ElementView;
        if (labelView != null)
            labelView.Text = block == null ? string.Empty : block.Text;
        // Clears the cached brace bottom, so Draw measures it again after this update.
        segmentBottom = -1;
    }

    /// <summary>
    /// The label stands beside the lifeline (left of it for a block on the outer side).
    /// </summary>
    public override Rectangle ComputeContentRectangle(Rectangle parent)
    {
        if (lifeline == null || Diagram == null)
            return Rectangle.Empty;
        ContentLayout format = ResolvedAppearance.LabelStyle.Format;
        textSize = labelView == null ? Size.Empty : labelView.Position(format.TextFormat, -1, -1, -1, -1, false, HAlign.Near).Size;
        int gap = Diagram.PerformDUScaling(DU.Six, false);
        // The label height is never less than the scaled DU.Six.
        int height = System.Math.Max(textSize.Height, Diagram.PerformDUScaling(DU.Six, true));
        // Example: lifeline X 200, gap 6, text 50 wide. A left (tertiary) block starts at 144 and
        // its indicator at 186, so both end at 194, just short of the gap; otherwise both start at
        // 206. The width is at least 8 so the indicator fits, and 2 is added to the height.
        int left = HasTertiaryFlag ? lifeline.Location.X - gap - textSize.Width : lifeline.Location.X + gap;
        referenceOrigin = new Point(HasTertiaryFlag ? lifeline.Location.X - gap - 8 : lifeline.Location.X + gap, 0);
        return new Rectangle(left, 0, System.Math.Max(textSize.Width, 8), height + 2);
    }

    public override void PositionElements()
    {
        base.PositionElements();
        if (labelView != null)
            labelView.SetSize(new Rectangle(DiagramRectangle.Location, textSize));
        referenceOrigin = new Point(referenceOrigin.X, DiagramRectangle.Top);
    }

    public override Size MinimumRequiredSize()
    {
        return Size.Empty;
    }

    public override void PerformSegmentReservation()
    {
        if (lifeline != null && Diagram != null && OwnerLifeline != null)
        {
            int length;
            // The model's Length is used when it is non-negative; otherwise the active default
            // applies for a primary block and the passive default for the others. Either value is
            // scaled through the diagram.
            if (ElementModel == null || ElementModel.Length.Value < 0d)
            {
                if (HasPrimaryFlag)
                {
                    length = Diagram.PerformDUScaling(DefaultActiveLength, false);
                }
                else
                {
                    length = Diagram.PerformDUScaling(DefaultPassiveLength, false);
                }
            }
            else
            {
                length = Diagram.PerformDUScaling(ElementModel.Length, false);
            }
            // A primary block reserves on its own lifeline, any other on the owner lifeline. Both
            // pass the same side flag and key that Draw later uses to find the segment.
            if (HasPrimaryFlag)
            {
                lifeline.ReserveSegment(HasTertiaryFlag, true, SegmentReservationKey, SegmentReservationKey, length);
                return;
            }
            OwnerLifeline.ReserveSegment(HasTertiaryFlag, true, SegmentReservationKey, SegmentReservationKey, length);
        }
    }

    public override void LoadInputForm(ControlPage page, long itemType)
    {
        OperationEditPage editPage = page as OperationEditPage;
        if (editPage != null)
        {
            editPage.ShowElement(ElementModel);
        }
    }

    public override int GetHeightGuidelineToBottom()
    {
        // The label sits mostly above the guideline. For text 14 high, 16 lies above the guideline
        // and 7 below it.
        return textSize.Height / 2;
    }

    public override int GetHeightTopToGuideline()
    {
        return textSize.Height + 2;
    }

    public override bool MatchesLifeline(Lifeline2 candidate)
    {
        return lifeline == candidate;
    }

    public override void AdjustLifelineGutters()
    {
        // With a lifeline, gutters are adjusted for this block's reservation key; the base
        // behaviour runs only without one.
        if (lifeline != null)
        {
            lifeline.AdjustGutters(SegmentReservationKey);
            return;
        }
        base.AdjustLifelineGutters();
    }

    public override bool IsCompatibleItemType(long itemType)
    {
        // Item types 7, 10 and 18 are accepted in addition to those the base accepts.
        if (itemType == 7L || itemType == 10L || itemType == 18L)
        {
            return true;
        }
        return base.IsCompatibleItemType(itemType);
    }

    public new BlockStart ElementModel
    {
        get
        {
            return Element as BlockStart;
        }
    }

    public override bool IsDisplayable
    {
        get
        {
            return base.IsDisplayable && lifeline != null;
        }
    }

    public override long ItemType
    {
        get
        {
            return 7L;
        }
    }

    public bool HasPrimaryFlag
    {
        // Each flag reads true when there is no BlockStart model, so such a shape counts as
        // primary, secondary and left-sided.
        get
        {
            return ElementModel == null || ElementModel.PrimaryFlag;
        }
    }

    public bool HasSecondaryFlag
    {
        get
        {
            return ElementModel == null || ElementModel.SecondaryFlag;
        }
    }

    public bool HasTertiaryFlag
    {
        get
        {
            return ElementModel == null || ElementModel.TertiaryFlag;
        }
    }

    protected virtual object SegmentReservationKey
    {
        // The key under which the segment is reserved and then found in Draw; by default it is the
        // shape itself.
        get
        {
            return this;
        }
    }
}
