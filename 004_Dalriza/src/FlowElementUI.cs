/*
 * Represents an element laid out in the body's vertical flow. ComputeFlowRectangle stacks each
 * element below the previous one, widening the gap so that two guidelined neighbours have their
 * guidelines at least flowY apart. Subclasses supply the size through ComputeContentRectangle and
 * the guideline heights. The enclosing BodyElementUI is found by walking up the ancestors and
 * cached; Update and a Parent change drop that cache, and Update also clears the computed flag so
 * placement runs again. The class also serves documentation data tips and builds the insertion
 * marker lines drawn between flow elements.
 */
using System.Drawing;

using Dalriza.SDB;
using Dalriza.SDB.Sequence;


public class FlowElementUI : DiagramElementUI, IDataTipProvider
{
    /// <summary>
    /// Cached enclosing body; null means it has not been looked up yet or was invalidated.
    /// </summary>
    private BodyElementUI bodyElementUI = null;
    private bool isHidden = false;
    /// <summary>
    /// Set once ComputeFlowRectangle has placed the element and cleared on every Update.
    /// </summary>
    private bool isFlowRectangleComputed = false;

    public FlowElementUI()
    {
    }

    #region IDataTipProvider Members

    public virtual bool MatchesDataTipItem(IDataTipProvider item)
    {
        return item is FlowElementUI && Element == ((FlowElementUI)item).Element;
    }

    /// <summary>
    /// A tip is wanted only when the body enables documentation tips and the element has non-empty
    /// documentation. GetDataTipText checks only the body setting.
    /// </summary>
    public virtual bool NeedsDataTip(Point mousePt, DataTipContext orInfo)
    {
        ElementBase docEl = Element as ElementBase;
        if (ElementModel().DisplayElementDocumentationDataTips && docEl != null 
            && docEl.HasDocumentation && !docEl.IsDocumentationEmpty)
        {
            return true;
        }

        return false;
    }

    public virtual string GetDataTipText(Point mousePt, DataTipContext orInfo)
    {
        ElementBase docEl = Element as ElementBase;
        if (docEl != null && ElementModel().DisplayElementDocumentationDataTips)
        {
            return docEl.Documentation;
        }

        return string.Empty;
    }

    #endregion

    #region Overrides

    public override void Update(ModelUpdateEventType updateType)
    {
        bodyElementUI = null;
        isFlowRectangleComputed = false;

        base.Update(updateType);
    }

    #endregion

    /// <summary>
    /// With no previous element, the content rectangle is moved down by the parent's top. Otherwise
    /// it goes spacing below the previous element's flow bottom. Example: verticalSpacing 10, flowY
    /// 40, previous guideline-to-bottom 8 and own top-to-guideline 12 give 8 + 10 + 12 = 30, which
    /// is less than 40. Spacing becomes 40 - 8 - 12 = 20, and the two guidelines end up exactly 40
    /// apart.
    /// </summary>
    public virtual void ComputeFlowRectangle(FlowElementUI prevUI, Rectangle parent, int flowY, int verticalSpacing)
    {
        Rectangle contentRectangle = ComputeContentRectangle(parent);

        if(prevUI == null)
        {
            contentRectangle.Offset(0, parent.Top);
            DiagramRectangle = contentRectangle;
        }
        else
        {
            int spacing = verticalSpacing;

            if(IsGuidelined && prevUI.IsGuidelined)
            {
                int prevBelowGuideline = prevUI.GetHeightGuidelineToBottomForFlowSpacing();
                int aboveGuideline = GetHeightTopToGuidelineForFlowSpacing();

                if(prevBelowGuideline + spacing + aboveGuideline < flowY)
                    spacing = flowY - prevBelowGuideline - aboveGuideline;
            }

            contentRectangle.Offset(0, prevUI.GetBottomForFlowSpacing() + spacing);
            DiagramRectangle = contentRectangle;
        }

        isFlowRectangleComputed = true;
    }

    /// <summary>
    /// The flow code adds the vertical offset to this rectangle. The base has no content, so it
    /// yields an empty rectangle.
    /// </summary>
    public virtual Rectangle ComputeContentRectangle(Rectangle parent)
    {
        return Rectangle.Empty;
    }

    public virtual void PostLayoutProcessing(Rectangle parent)
    {
    }

    public virtual int GetHeightGuidelineToBottom()
    {
        return 0;
    }

    public virtual int GetHeightTopToGuideline()
    {
        return 0;
    }

    /// <summary>
    /// ComputeFlowRectangle uses the ForSpacing variants. By default they equal the plain heights,
    /// and subclasses may measure differently while flowing.
    /// </summary>
    public virtual int GetHeightGuidelineToBottomForFlowSpacing()
    {
        return GetHeightGuidelineToBottom();
    }

    public virtual int GetHeightTopToGuidelineForFlowSpacing()
    {
        return GetHeightTopToGuideline();
    }

    public virtual int GetBottomForFlowSpacing()
    {
        return DiagramRectangle.Bottom;
    }

    public virtual bool MatchesLifeline(Lifeline2 l)
    {
        return false;
    }

    public virtual void PerformSegmentReservation()
    {
    }

    public virtual void AdjustLifelineGutters()
    {
    }

    /// <summary>
    /// Returns the center, top-left and bottom-right of the rectangle, in that order. The center
    /// rounds down; for example, left 10 and width 5 give x 12.
    /// </summary>
    public virtual Point[] GetViewPoints()
    {
        Rectangle rect = DiagramRectangle;
        Point center = new Point(rect.Left + rect.Width / 2, rect.Top + rect.Height / 2);

        return new Point[] { center, rect.Location, new Point(rect.Right, rect.Bottom) };
    }

    /// <summary>
    /// The base ignores parent and location and leaves the element with an empty rectangle.
    /// </summary>
    public virtual void PerformFixedLayout(Rectangle parent, Point location)
    {
        DiagramRectangle = Rectangle.Empty;
    }

    public virtual Point DetermineReferenceIndicatorOffset(Point source, Point offset)
    {
        return offset;
    }

    public virtual string GetDocumentation()
    {
        ElementBase docEl = Element as ElementBase;
        if (docEl != null)
        {
            return docEl.Documentation;
        }

        return null;
    }

    /// <summary>
    /// A point counts only if it lies above the vertical middle of the view's rectangle, and x is
    /// not tested. For example, top 100 and bottom 141 give middle 120, so y 119 counts and y 120
    /// does not. A view that cannot be displayed never matches.
    /// </summary>
    protected override bool DoesElementUIContainIPPoint(DiagramElementUI ui, Point pt, bool exact)
    {
        if(!ui.IsDisplayable)
            return false;

        Rectangle rect = ui.DiagramRectangle;
        int middle = (rect.Top + rect.Bottom) / 2;

        return pt.Y < middle;
    }

    protected override Point[] GetInsertionPositionLines(DiagramElementUI prevUI, DiagramElementUI nextUI)
    {
        return GetInsertionPositionLines(DiagramRectangle, ElementModel(), prevUI, nextUI);
    }

    /// <summary>
    /// The lines of the insertion position between two flow elements across an area of the body (a flow
    /// element's that holds others, or the body's own).
    /// </summary>
    public static Point[] GetInsertionPositionLines(Rectangle area, BodyElementUI body, DiagramElementUI prevUI, DiagramElementUI nextUI)
    {
        // Before the first element the line runs along the area's top. After the last element, or
        // when there are no neighbours, it runs along the bottom. Between two elements the two
        // cases below apply.
        int left = area.Left;
        int right = area.Right;

        if(prevUI == null && nextUI != null)
        {
            int top = area.Top;
            return new Point[] { new Point(left, top), new Point(right, top) };
        }

        if(nextUI == null)
        {
            int bottom = area.Bottom;
            return new Point[] { new Point(left, bottom), new Point(right, bottom) };
        }

        int halfSpacing = body.GetGuidelineSpacing() / 2;

        // When both elements sit on one guideline, the marker is a step. It runs across the top of
        // the guideline's layout area minus half the body spacing, to the midpoint between the two
        // elements, down, and then along the bottom plus half the spacing to the right edge.
        if(BodyElementUI.AreOnSharedGuideline((FlowElementUI)prevUI, (FlowElementUI)nextUI))
        {
            Guideline2 guideline = ((GuidelinedElementUI)prevUI).ElementModel();
            int middle = (prevUI.DiagramRectangle.Right + nextUI.DiagramRectangle.Left) / 2;
            int above = guideline.LayoutAreaTop - halfSpacing;
            int below = guideline.LayoutAreaBottom + halfSpacing;

            return new Point[] { new Point(left, above), new Point(middle, above), new Point(middle, below), new Point(right, below) };
        }

        // Otherwise one line runs midway between the previous element's bottom and the next one's
        // top, using a guidelined element's layout area in place of its rectangle. For example,
        // bottom 200 and top 230 give y 215.
        int nextTop = nextUI.DiagramRectangle.Top;
        if(((FlowElementUI)nextUI).IsGuidelined)
            nextTop = ((GuidelinedElementUI)nextUI).ElementModel().LayoutAreaTop;

        int prevBottom = prevUI.DiagramRectangle.Bottom;
        if(((FlowElementUI)prevUI).IsGuidelined)
            prevBottom = ((GuidelinedElementUI)prevUI).ElementModel().LayoutAreaBottom;

        int y = (prevBottom + nextTop) / 2;

        return new Point[] { new Point(left, y), new Point(right, y) };
    }

    /// <summary>
    /// Hides the base ElementModel and returns the nearest BodyElementUI ancestor. A null result is
    /// not cached, so a failed lookup is tried again on the next call.
    /// </summary>
    public new BodyElementUI ElementModel()
    {
        if (bodyElementUI == null)
        {
            bodyElementUI = GetAncestor(typeof(BodyElementUI)) as BodyElementUI;
        }

        return bodyElementUI;
    }

    public bool IsHidden()
    {
        return isHidden;
    }

    public void SetHidden(bool hidden)
    {
        isHidden = hidden;
    }

    /// <summary>
    /// A disabled element is invisible whatever the hidden flag says; with no element, only the
    /// flag counts.
    /// </summary>
    public override bool IsVisible
    {
        get
        {
            if(Element != null && !((ElementBase)Element).IsEnabled)
                return false;
            else
                return !isHidden;
        }
    }

    public override LayoutElement Parent
    {
        set
        {
            base.Parent = value;
            bodyElementUI = null;
        }
    }

    public virtual bool IsGuidelined
    {
        get
        {
            return false;
        }
    }

    /// <summary>
    /// With no element, the layout is taken as Flow.
    /// </summary>
    public virtual ElementLayout Layout
    {
        get
        {
            if(Element == null)
                return ElementLayout.Flow;

            return ((ElementBase)Element).Layout;
        }
    }

    public virtual bool IsFreeLayout
    {
        get
        {
            return Layout == ElementLayout.Free;
        }
    }

    public virtual bool IsAutomaticLayout
    {
        get
        {
            return false;
        }
    }

    #region Base Overrides

    public override bool IsBodyElementUI
    {
        get
        {
            return true;
        }
    }

    #endregion


    public virtual bool FlowRectangleComputed
    {
        get
        {
            return isFlowRectangleComputed;
        }

        set
        {
            isFlowRectangleComputed = value;
        }
    }

    public virtual Rectangle PrintRectangle
    {
        get
        {
            return this.diagramRectangle;
        }
    }

    #region Base Overrides

    /// <summary>
    /// Only a Default layer is remapped, to BodyFlow for flow elements and BodyFree otherwise; any
    /// other layer from the base is kept.
    /// </summary>
    public override ZLayer Layer
    {
        get
        {
            ZLayer layer = base.Layer;

            if(layer == ZLayer.Default)
            {
                if(IsFlowElementUI)
                    layer = ZLayer.BodyFlow;
                else
                    layer = ZLayer.BodyFree;
            }

            return layer;
        }
    }

    #endregion

    protected virtual ElementBase.Appearance2 ResolvedAppearance
    {
        get
        {
            return (ElementBase.Appearance2) ResolvedElementAppearance;
        }
    }
}
