/*
 * Represents a flow element drawn on a horizontal Guideline2, which it may share with neighbouring
 * elements. CreateGuidelineUIs either joins the last guideline in the running list or creates and
 * numbers a new one. SetGuideline keeps the links on both the element and the guideline
 * consistent. PositionElements sets the guideline's LayoutAreaTop from the element's top, and
 * AdjustFlowRectangleToGuideline moves the element when the guideline value changes. While the
 * body is building lifelines, flow spacing is measured against the body's lifeline bottom instead
 * of the element itself.
 */
using System;
using System.Collections;
using System.Drawing;


public class GuidelinedElementUI : FlowElementUI
{
    private Guideline2 guidelineUI = null;

    public GuidelinedElementUI()
    {
    }

    #region Overrides

    /// <summary>
    /// Puts the guideline at the element's top plus its top-to-guideline height; for example, top
    /// 100 and height 7 give 107.
    /// </summary>
    public override void PositionElements()
    {
        if(guidelineUI != null)
            guidelineUI.LayoutAreaTop = diagramRectangle.Top + GetHeightTopToGuideline();
    }

    #endregion

    #region Overrideable Methods

    /// <summary>
    /// Returns the next free identifier. It is unchanged when the element joins the last guideline
    /// or no guideline could be created; otherwise it is one higher, after the new guideline takes
    /// the current value and is appended to prev. Joining needs all of these: the caller allows
    /// sharing, this element's ShareGuideline is true, the list is non-empty and the last guideline
    /// agrees.
    /// </summary>
    public virtual int CreateGuidelineUIs(int identifier, ArrayList prev, bool createSharedGuideline)
    {
        if(createSharedGuideline && ShareGuideline && prev.Count > 0)
        {
            Guideline2 test = prev[prev.Count - 1] as Guideline2;

            // Test if we are compatible to share with the last guideline in the collection.

            if(test.IsSharedWith(this))
            {
                SetGuideline(test);
                return identifier;
            }
        }

        Guideline2 guidelineUI = base.ElementModel().CreateElementUI(StringDecoder.DecodeString("\u001D/3>?634?"), this) as Guideline2;

        if(guidelineUI != null)
        {
            SetGuideline(guidelineUI);

            guidelineUI.Identifier = identifier;

            prev.Add(guidelineUI);

            identifier++;
        }

        return identifier;
    }

    public virtual bool CanShareGuidelineWithElement(GuidelinedElementUI item)
    {
        return false;
    }

    /// <summary>
    /// The element's top is recorded in the body's lifeline range only while the body is building
    /// lifelines.
    /// </summary>
    public override void ComputeFlowRectangle(FlowElementUI prevUI, Rectangle parent, int flowY, int verticalSpacing)
    {
        base.ComputeFlowRectangle(prevUI, parent, flowY, verticalSpacing);

        if(base.ElementModel().IsBuildingLifelines)
            base.ElementModel().SetLifelineRange(this, diagramRectangle.Top, parent);
    }

    /// <summary>
    /// Places the content rectangle at the given top instead of below a previous element, and marks
    /// it computed.
    /// </summary>
    public virtual void ComputeSharedFlowRectangle(int top, Rectangle parent)
    {
        Rectangle contentRectangle = ComputeContentRectangle(parent);
        contentRectangle.Offset(0, top);
        DiagramRectangle = contentRectangle;
        FlowRectangleComputed = true;
    }

    /// <summary>
    /// Does nothing until flow placement has run. It then moves the element vertically so its top
    /// plus top-to-guideline height equals updatedGuidelineX. For example, top 100, height 7 and a
    /// new value of 120 shift it down 13, after which the guideline position is reapplied.
    /// </summary>
    public virtual void AdjustFlowRectangleToGuideline(int updatedGuidelineX)
    {
        if (FlowRectangleComputed)
        {
            int topToGuidelineHeight = GetHeightTopToGuideline();
            int deltaY = updatedGuidelineX - (diagramRectangle.Top + topToGuidelineHeight);
            Rectangle updatedRect = diagramRectangle;
            updatedRect.Offset(0, deltaY);
            DiagramRectangle = updatedRect;

            // now reposition this element, since it shifted
            PositionElements();
        }
    }

    public virtual bool AdjustFlowRectangleSize(int top, Rectangle parent, bool doCreeper)
    {
        return false;
    }

    /// <summary>
    /// Orders guideline members left to right by the left edge of their rectangles.
    /// </summary>
    public virtual int CompareForGuideline(GuidelinedElementUI item)
    {
        return DiagramRectangle.Left.CompareTo(item.DiagramRectangle.Left);
    }



    /// <summary>
    /// While building lifelines, the height below the guideline is the distance from the body's top
    /// to its lifeline bottom.
    /// </summary>
    public override int GetHeightGuidelineToBottomForFlowSpacing()
    {
        if(base.ElementModel().IsBuildingLifelines)
            return base.ElementModel().LifelineBottom - base.ElementModel().DiagramRectangle.Y;

        return GetHeightGuidelineToBottom();
    }

    public override int GetHeightTopToGuidelineForFlowSpacing()
    {
        return GetHeightTopToGuideline();
    }

    public override int GetBottomForFlowSpacing()
    {
        if(base.ElementModel().IsBuildingLifelines)
            return base.ElementModel().LifelineBottom;

        return base.GetBottomForFlowSpacing();
    }



    #region Reserve Lifeline Helpers
    
    /// <summary>
    /// Combines the room on each side: the smaller side plus the larger side, with the larger
    /// capped at twice the smaller. For example, 30 and 100 give 30 + min(100, 60) = 90, and 50 and
    /// 50 give 100.
    /// </summary>
    protected int ConstrainSameSize(int availLeft, int availRight, bool free)
    {
        int maxSize = Math.Max(availLeft, availRight);
        int minSize = Math.Min(availLeft, availRight);

        return minSize + Math.Min(maxSize, 2 * minSize);
    }

    /// <summary>
    /// Starts from a position that centers a span of the given size on topY, then shifts it so that
    /// no more than availLeft lies before topY and no more than availRight after it. For example,
    /// topY 200, size 80 and availLeft 30: the centered start 160 needs 40 before topY, so it moves
    /// to 170.
    /// </summary>
    protected int ConstrainDifferentSize(int availLeft, int availRight, bool free, int topY, int height)
    {
        int newTopY = topY - (height / 2);

        if (topY - newTopY > availLeft)
        {
            newTopY = topY - availLeft;
        }
        else if (newTopY + height - topY > availRight)
        {
            newTopY = topY + availRight - height;
        }

        return newTopY;
    }

    #endregion

    #endregion

    #region Base overrides

    /// <summary>Indicates whether this element is drawn using a guideline. Flow spacing 
    /// calculation needs to know this in order to determine whether or not to count the 
    /// guideline when calculating spacing.</summary>
    public override bool IsGuidelined
    {
        get
        {
            return true;
        }
    }

    #endregion

    public new Guideline2 ElementModel()
    {
        return guidelineUI;
    }

    /// <summary>
    /// Reassigning the same guideline does nothing. Otherwise the field changes first, then the old
    /// guideline drops this element and the new one adds it.
    /// </summary>
    public void SetGuideline(Guideline2 value)
    {
        if(value != guidelineUI)
        {
            Guideline2 prev = guidelineUI;

            guidelineUI = value;

            if(prev != null)
                prev.RemoveGuidelined(this);

            if(guidelineUI != null)
                guidelineUI.AddGuidelined(this);
        }
    }

    public virtual bool ShareGuideline
    {
        get
        {
            return false;
        }
    }
}
