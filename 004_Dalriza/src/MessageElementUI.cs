/*
 * Represents an ActionElement, drawn as its name in text on its source's lifeline. Update finds
 * the lifeline through the body and keeps a ContentRenderer holding the action name. Layout sizes
 * that text to the room the body reports on either side of the lifeline and positions it around
 * the lifeline's x. Half the text height serves as both guideline heights, so the guideline runs
 * through the middle of the label. Without a lifeline the view is not displayable and lays out as
 * empty.
 */
using System.Drawing;


public class MessageElementUI : GuidelinedElementUI
{
    /// <summary>
    /// Lifeline of the action's source; null when there is no action, no body or no matching
    /// lifeline.
    /// </summary>
    private Lifeline2 lifeline;
    private ContentRenderer edgeUI;
    /// <summary>
    /// Text size from the last layout; the guideline heights are derived from it.
    /// </summary>
    private System.Drawing.Size minSize;
    protected bool contentComputed;

    /// <summary>
    /// Finds the action's lifeline and makes the view of its text.
    /// </summary>
    public override void Update(Dalriza.SDB.ModelUpdateEventType updateType)
    {
        base.Update(updateType);
        ActionElement action = Element as ActionElement;
        BodyElementUI body = ((FlowElementUI)this).ElementModel();
        lifeline = (action == null || body == null) ? null : body.FindLifeline(action.Source);
        // The renderer is rebuilt when missing or for update types at or above ModelChange; lower
        // update types reuse it, but it is still updated and given the current name.
        if (edgeUI == null || updateType >= Dalriza.SDB.ModelUpdateEventType.ModelChange)
            edgeUI = Diagram == null ? null : Diagram.CreateElementUI(string.Empty, this) as ContentRenderer;
        if (edgeUI != null)
        {
            edgeUI.Update(updateType);
            edgeUI.Text = action == null ? string.Empty : action.Name;
        }
    }

    public override void Draw(Graphics graphics, Rectangle clip)
    {
        base.Draw(graphics, clip);

        // The label is drawn only when there is a lifeline and a guideline, and it gets a border
        // while selected.
        if (lifeline != null && base.ElementModel() != null && diagramRectangle != null)
        {
            ElementBase.Appearance2 rsa = this.ResolvedAppearance;

            if (edgeUI != null)
            {
                edgeUI.Paint(graphics, rsa.Format);
            }

            if (IsSelected && edgeUI != null)
            {
                edgeUI.DrawBorder(graphics, DefaultMargin, DropIndicatorColor);
            }
        }
    }

    /// <summary>
    /// Sets contentComputed even when it returns empty. The width comes from ConstrainSameSize of
    /// the room beside the lifeline, and the left edge from ConstrainDifferentSize around the
    /// lifeline's x. For example, a lifeline at 300 and text 80 wide with 30 room on the left gives
    /// left 270 rather than 260. The top is 0, so the flow code can add the offset.
    /// </summary>
    public override Rectangle ComputeContentRectangle(Rectangle parent)
    {
        contentComputed = true;

        if (lifeline != null && ((FlowElementUI)this).ElementModel() != null && diagramRectangle != null && edgeUI != null)
        {
            ContentLayout sf = this.ResolvedAppearance.Format;

            int availLeft, availRight;

            ((FlowElementUI)this).ElementModel().GetRouteExtents(this, lifeline, base.ElementModel(), out availLeft, out availRight, false);

            int availWidth = ConstrainSameSize(availLeft, availRight, false);

            Rectangle textRect = edgeUI.Layout(sf, availWidth);

            int left = ConstrainDifferentSize(availLeft, availRight, false, lifeline.Location.X, textRect.Width);

            // Only the x position is known here; PositionElements later copies the full rectangle
            // into the renderer once the top is set.
            edgeUI.MoveTo(new Point(left, 0));

            minSize = textRect.Size;

            return new Rectangle(new Point(left, 0), textRect.Size);
        }

        return Rectangle.Empty;
    }

    /// <summary>
    /// No minimum size is reported; the text size is kept in minSize instead.
    /// </summary>
    public override System.Drawing.Size MinimumRequiredSize()
    {
        return System.Drawing.Size.Empty;
    }

    public override void PositionElements()
    {
        base.PositionElements();

        if (edgeUI != null)
        {
            edgeUI.DiagramRectangle = DiagramRectangle;
            edgeUI.PositionElements();
        }
    }

    /// <summary>
    /// Fills the editor only when it is an ActionEditorPanel; other pages are left untouched.
    /// </summary>
    public override void LoadInputForm(ControlPage uiForm, long elementType)
    {
        if (uiForm is ActionEditorPanel)
        {
            ((ActionEditorPanel) uiForm).ShowElement(this.ElementModel());
        }
    }

    /// <summary>
    /// Needs this view to allow sharing and the other view to show an ActionElement; two message
    /// views on the same lifeline never share.
    /// </summary>
    public override bool CanShareGuidelineWithElement(GuidelinedElementUI item)
    {
        if (ShareGuideline && item != null && item.Element is ActionElement)
        {
            if (item is MessageElementUI && lifeline == ((MessageElementUI) item).lifeline)
            {
                return false;
            }

            return true;
        }

        return false;
    }

    public override int GetHeightGuidelineToBottom()
    {
        return minSize.Height / 2;
    }

    public override int GetHeightTopToGuideline()
    {
        return minSize.Height / 2;
    }

    /// <summary>
    /// Repeats the width and left edge computation at the given top, passing createSharedGuideline
    /// through to the body's extents and the constraint helpers. Returns true only when the left
    /// edge or width changed, so a change of height alone returns false.
    /// </summary>
    public override bool AdjustFlowRectangleSize(int top, Rectangle parent, bool createSharedGuideline)
    {
        if (lifeline != null && ((FlowElementUI)this).ElementModel() != null && diagramRectangle != null && edgeUI != null)
        {
            ContentLayout sf = this.ResolvedAppearance.Format;

            int availLeft, availRight;

            ((FlowElementUI)this).ElementModel().GetRouteExtents(this, lifeline, base.ElementModel(), out availLeft, out availRight, createSharedGuideline);

            int availWidth = ConstrainSameSize(availLeft, availRight, createSharedGuideline);

            Rectangle textRect = edgeUI.Layout(sf, availWidth);

            int left = ConstrainDifferentSize(availLeft, availRight, createSharedGuideline, lifeline.Location.X, textRect.Width);

            bool pendingPostLayout = ((left != DiagramRectangle.Left) || (textRect.Width != DiagramRectangle.Width));
            DiagramRectangle = new Rectangle(new Point(left, top), textRect.Size);
            minSize = textRect.Size;
            PositionElements();
            return pendingPostLayout;
        }

        return false;
    }

    public override bool MatchesLifeline(Lifeline2 l)
    {
        return lifeline == l;
    }

    /// <summary>
    /// Reserves on the lifeline how far the label reaches on each side of the lifeline's x. For
    /// example, lifeline 300 and a label from 270 to 350 give 30 left and 50 right.
    /// </summary>
    public override void AdjustLifelineGutters()
    {
        if (lifeline != null)
        {
            int leftSide = lifeline.Location.X - diagramRectangle.Left;
            int rightSide = diagramRectangle.Right - lifeline.Location.X;

            lifeline.SetGutterFromReservation(true, leftSide, rightSide);
        }
        else
        {
            base.AdjustLifelineGutters();
        }
    }

    /// <summary>
    /// Item type 5 is accepted in addition to whatever the base accepts; the view's own ItemType is
    /// 6.
    /// </summary>
    public override bool IsCompatibleItemType(long itemType)
    {
        long type = itemType;

        if (type == 5)
            return true;

        return base.IsCompatibleItemType(itemType);
    }

    public new ActionElement ElementModel()
    {
        return Element as ActionElement;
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
            return 6;
        }
    }

    #region ShareGuideline

    /// <summary>
    /// Sharing is allowed only when the action asks to align with a guideline and its destination
    /// is not locked.
    /// </summary>
    public override bool ShareGuideline
    {
        get
        {
            ActionElement repr = ElementModel();

            return repr != null && repr.AlignWithGuideline && !repr.IsDestinationLocked;
        }
    }

    #endregion
}
