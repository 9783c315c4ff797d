/*
 * Draws an attribute as a box holding its name, centred on the lifeline of its source element.
 * Update finds that lifeline from the model's Source and refreshes a ContentRenderer with the
 * name. ComputeContentRectangle sizes the box and places it, and a reference point, around the
 * lifeline's X. PositionElements then moves both to the final top, and each step uses fields the
 * one before it set. Draw paints the box; if the name is empty and the diagram shows reference
 * indicators, it also paints an 8 by 8 indicator, with corner handles when selected. Without a
 * lifeline the shape is not displayable and lays out as an empty rectangle.
 */
using System.Drawing;
using System.Drawing.Drawing2D;

public class AttributeShape : FlowElementUI
{
    /// <summary>
    /// Lifeline of the attribute's source, set in Update. While it is null, drawing, layout and
    /// segment sharing are skipped and IsDisplayable is false.
    /// </summary>
    private Lifeline2 lifeline;
    /// <summary>
    /// Top-left of the reference indicator. Its X comes from ComputeContentRectangle, 4 left of the
    /// lifeline so the 8-pixel indicator is centred on it; its Y comes from DiagramRectangle.Top in
    /// PositionElements.
    /// </summary>
    private Point referenceOrigin;
    private ContentRenderer contentRenderer;
    private Size contentSize;
    private ElementView labelView;
    private Size labelSize;

    public override void Draw(Graphics g, Rectangle clip)
    {
        base.Draw(g, clip);
        // Nothing of the attribute is drawn until Update has found a lifeline and a renderer
        // exists.
        if (lifeline != null && Diagram != null && contentRenderer != null)
        {
            ElementBase.Appearance2 appearance = ResolvedAppearance;
            contentRenderer.Paint(g, appearance.TextFormat);
            // The indicator stands in for an empty name, so a nameless attribute stays visible.
            if (Diagram.ShowReferenceIndicators && (contentRenderer.Text == null || contentRenderer.Text.Length == 0))
            {
                Rectangle indicator = new Rectangle(referenceOrigin, new Size(8, 8));
                using (GraphicsPath path = new GraphicsPath())
                {
                    DrawingHelpers.LineDrawer.AddIndicator(path, indicator);
                    // The graphics state is saved and restored so the background fills only inside
                    // the indicator path and later drawing is not clipped. The border is drawn
                    // after the restore, so the clip does not cut it.
                    GraphicsState state = g.Save();
                    try
                    {
                        g.SetClip(path, CombineMode.Intersect);
                        BackgroundPainter.Paint(g, appearance.Background, indicator, Diagram.DiagramBackgroundColor);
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
                if (labelView != null)
                {
                    labelView.Paint(g, appearance.LabelStyle.Format);
                }
                if (IsSelected)
                {
                    // Four handles, each DefaultMargin wide, are centred on the indicator's
                    // corners, moving right, down, then left. For an indicator at (96,20) with
                    // margin 6, they start at (93,17), (101,17), (101,25) and (93,25).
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
                // Once the indicator is drawn, the content's selection border is skipped.
                return;
            }
            if (IsSelected)
            {
                contentRenderer.DrawBorder(g, DiagramElementUI.DefaultMargin, DiagramElementUI.DropIndicatorColor);
            }
        }
    }

    /// <summary>
    /// Finds the attribute's lifeline and makes the views of its text and label.
    /// </summary>
    public override void Update(Dalriza.SDB.ModelUpdateEventType updateType)
    {
        base.Update(updateType);
        Attribute2 attribute = ElementModel;
        BodyElementUI body = ((FlowElementUI)this).ElementModel();
        // A missing model or body element leaves the shape with no lifeline.
        lifeline = (attribute == null || body == null) ? null : body.FindLifeline(attribute.Source);
        // The renderer is built once, and rebuilt only for updates of ModelChange or higher in the
        // enum order; weaker updates reuse it.
        if (Diagram != null && (contentRenderer == null || updateType >= Dalriza.SDB.ModelUpdateEventType.ModelChange))
            contentRenderer = Diagram.CreateElementUI(string.Empty, this) as ContentRenderer;
        if (contentRenderer != null)
        {
            contentRenderer.Update(updateType);
            // The renderer shows the attribute's Name, not its Text; with no model it shows an
            // empty string.
            contentRenderer.Text = attribute == null ? string.Empty : attribute.Name;
        }
    }

    /// <summary>
    /// The attribute's text stands in a box centred on its lifeline.
    /// </summary>
    public override Rectangle ComputeContentRectangle(Rectangle parent)
    {
        if (lifeline == null || contentRenderer == null)
            return Rectangle.Empty;
        // The format is cloned, so these defaults change only this layout: no box style becomes a
        // rounded rectangle, and a null border becomes a 1-pixel black line.
        ContentLayout format = ResolvedAppearance.TextFormat.Clone();
        if (format.BoxStyle == Dalriza.SDB.TextBoxStyle.None)
            format.BoxStyle = Dalriza.SDB.TextBoxStyle.RoundedRectangle;
        if (format.Border.IsNull)
            format.Border = new LineStyle(Color.Black, 1f);
        contentSize = contentRenderer.Layout(format, -1).Size;
        // Example: a lifeline at X 200 and content 60 wide give left 170, so the box spans 170 to
        // 230. The top of 0 is later replaced, when PositionElements moves the renderer and the
        // indicator to DiagramRectangle.
        int left = lifeline.Location.X - contentSize.Width / 2;
        referenceOrigin = new Point(lifeline.Location.X - 4, 0);
        return new Rectangle(left, 0, contentSize.Width, contentSize.Height);
    }

    public override void PositionElements()
    {
        base.PositionElements();
        if (contentRenderer != null)
            contentRenderer.MoveTo(DiagramRectangle.Location);
        referenceOrigin = new Point(referenceOrigin.X, DiagramRectangle.Top);
    }

    public override Size MinimumRequiredSize()
    {
        // An empty size means the shape sets no minimum.
        return Size.Empty;
    }

    public override void PerformSegmentReservation()
    {
        // If the owner lifeline's FindOperation returns an operation for this shape, both the
        // attribute's lifeline and the owner lifeline share that operation's segment.
        if (lifeline != null && OwnerLifeline != null)
        {
            OperationShape operation = OwnerLifeline.FindOperation(this);
            if (operation != null)
            {
                lifeline.ShareSegment(operation);
                OwnerLifeline.ShareSegment(operation);
            }
        }
    }

    public override void LoadInputForm(ControlPage page, long itemType)
    {
        // Only an AttributeEditPage is filled; other pages are ignored.
        AttributeEditPage editPage = page as AttributeEditPage;
        if (editPage != null)
        {
            editPage.ShowElement(ElementModel);
        }
    }

    public override bool MatchesLifeline(Lifeline2 candidate)
    {
        // This compares references with the lifeline found in Update, so a null candidate matches
        // while no lifeline is resolved.
        return lifeline == candidate;
    }

    public int GetElementTop()
    {
        return Bounds.Top;
    }

    public override void AdjustLifelineGutters()
    {
        // With a lifeline, the shared gutters are adjusted for whatever operation FindOperation
        // returns; the base behaviour runs only when there is no lifeline.
        if (lifeline != null)
        {
            OperationShape operation = OwnerLifeline.FindOperation(this);
            lifeline.AdjustSharedGutters(operation);
            return;
        }
        base.AdjustLifelineGutters();
    }

    public override bool IsCompatibleItemType(long itemType)
    {
        // Item types 9 and 11 are accepted in addition to those the base accepts.
        if (itemType == 9L || itemType == 11L)
        {
            return true;
        }
        return base.IsCompatibleItemType(itemType);
    }

    public new Attribute2 ElementModel
    {
        get
        {
            return Element as Attribute2;
        }
    }

    public override bool IsDisplayable
    {
        get
        {
            // Hidden whenever Update found no lifeline.
            return base.IsDisplayable && lifeline != null;
        }
    }

    public override long ItemType
    {
        get
        {
            return 8L;
        }
    }
}
