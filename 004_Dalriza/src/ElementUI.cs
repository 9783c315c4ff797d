/*
 * Base UI for header-layer diagram elements. It supplies documentation data tips from its
 * ElementData, walks sub-element UIs depth-first to collect or find lifelined ones, and scales
 * appearance padding through the canvas. It takes its owning lane from whatever parent it is
 * given. Visibility combines the model element's own visibility with the IsHidden filter flag, and
 * most sizing members return neutral defaults.
 */
using System;
using System.Drawing;

using Dalriza.SDB;
using Dalriza.SDB.Sequence;

public class ElementUI :
	DiagramElementUI, IDataTipProvider
{
	#region Constructor

	public ElementUI()
	{
	}

	#endregion

	#region IDataTipProvider Members

	/// <summary>
	/// Two providers match when both are ElementUI over the same Element reference.
	/// </summary>
	public virtual bool MatchesDataTipItem(IDataTipProvider item)
	{
		return item is ElementUI &&
			(Element == ((ElementUI) item).Element);
	}

	/// <summary>
	/// Needs the base ElementModel's documentation-tip switch on, plus an ElementData model that
	/// has documentation. point and hitTest are not used.
	/// </summary>
	public virtual bool NeedsDataTip (Point point, DataTipContext hitTest)
	{
		ElementData appearance = ElementModel;

		if (base.ElementModel.DisplayElementDocumentationDataTips &&
			appearance != null &&
			appearance.HasDocumentation)
		{
			return true;
		}

		return false;
	}

	/// <summary>
	/// Returns the documentation whenever tips are enabled, even if it is empty. Otherwise it
	/// returns string.Empty.
	/// </summary>
	public virtual string GetDataTipText (Point point, DataTipContext hitTest)
	{
		ElementData appearance = ElementModel;

		if (appearance != null && base.ElementModel.DisplayElementDocumentationDataTips)
			return appearance.Documentation;

		return string.Empty;
	}

	#endregion

	#region Public Methods

	public override void Update(ModelUpdateEventType type)
	{
		base.Update (type);
	}

	public virtual string GetElementName()
	{
		if (ElementModel != null)
			return ElementModel.GetElementName();

		return null;
	}

	/// <summary>
	/// Defaults: the width is the minimum required width, the count is 1 and the lifeline offset is
	/// 0.
	/// </summary>
	public virtual int GetSpacingElementWidth()
	{
		return MinimumRequiredSize().Width;
	}

	public virtual int GetSpacingElementCount()
	{
		return 1;
	}

	public virtual int GetLifelineOffset()
	{
		return 0;
	}

	public virtual void ComputeRectangle(int indent, ElementGroupUI seq)
	{
	}

	/// <summary>
	/// Depth-first, each parent before its children, and only where sub-elements are supported.
	/// </summary>
	public virtual void AddLifelinedElements(ElementUIList elements)
	{
		if (HasLifeline)
			elements.Add(this);

		// Pass it on to our children.
		if (SupportsSubElements)
		{
			foreach (ElementUI child in SubElementUIs)
				child.AddLifelinedElements (elements);
		}
	}

	/// <summary>
	/// Depth-first; the first match wins. The cast throws unless this object really is a
	/// LifelineElementUI.
	/// </summary>
	public virtual LifelineElementUI GetLifelinedElementUI(ElementData element)
	{
		if (MatchesElement(element) && HasLifeline)
			return (LifelineElementUI) (object) this;

		if (SupportsSubElements)
		{
			foreach (ElementUI child in SubElementUIs)
			{
				LifelineElementUI found = child.GetLifelinedElementUI(element);
				if (found != null)
					return found;
			}
		}

		return null;
	}

	/// <summary>
	/// Both values stay 0 when there is no resolved appearance or no canvas, or when default
	/// padding is flagged. Otherwise the appearance values go through PerformDUScaling.
	/// </summary>
	public virtual void GetPadding(out int x, out int y)
	{
		x = 0;
		y = 0;

		ElementData.ElementAppearance resolvedAppearance = ResolvedAppearance;

		if (resolvedAppearance != null && Canvas != null)
		{
			if (!resolvedAppearance.UsesDefaultXPadding)
				x = Canvas.PerformDUScaling(resolvedAppearance.XPadding, false);

			if (!resolvedAppearance.UsesDefaultYPadding)
				y = Canvas.PerformDUScaling(resolvedAppearance.YPadding, false);
		}
	}

	/// <summary>
	/// Adds, for both horizontal and vertical padding, the part that exceeds half of width.
	/// Example: width 10, horizontal 8 and vertical 3 give 3 + 0 = 3. An odd width rounds down, so
	/// 11 halves to 5.
	/// </summary>
	public virtual int AdjustTotalWidthForPadding (int width)
	{
		int width2 = 0;

		int horzPadding;
		int vertPadding;

		GetPadding(out horzPadding, out vertPadding);

		width2 += Math.Max(0, horzPadding - width / 2);

		width2 += Math.Max(0, vertPadding - width / 2);

		return width2;
	}

	public virtual void DrawBodyPortion (Graphics graphics,
		BodyElementUI clipRegion, ZLayer layer)
	{
		if (SupportsSubElements)
		{
			foreach (ElementUI child in SubElementUIs)
				child.DrawBodyPortion(graphics, clipRegion, layer);
		}
	}

	#endregion

	#region Protected and Private Methods

	/// <summary>
	/// Non-displayable UIs never match. Otherwise the point counts when it lies left of the box's
	/// midpoint: for a box spanning 100 to 140, x = 119 matches and x = 120 does not.
	/// </summary>
	protected override bool DoesElementUIContainIPPoint(DiagramElementUI ui,
		Point ip, bool isLine)
	{
		// Don't test invisible ones.
		if (!ui.IsDisplayable)
			return false;

		Rectangle box = ui.BoundingRectangle;

		int middleX = (box.Right + box.Left) / 2;

		if (ip.X < middleX)
			return true;

		return false;
	}

	/// <summary>
	/// A vertical line midway between the right edge of the element before and the left edge of the
	/// element after. Our own edges stand in for missing neighbours. Example: a right edge of 50
	/// and a left edge of 90 give x = 70.
	/// </summary>
	protected override Point[] GetInsertionPositionLines(
		DiagramElementUI elementUI1,
		DiagramElementUI elementUI2)
	{
		int x = 0;

		int left = BoundingRectangle.Left;
		int right = BoundingRectangle.Right;

		if (elementUI1 != null)
			left = elementUI1.BoundingRectangle.Right;

		if (elementUI2 != null)
			right = elementUI2.BoundingRectangle.Left;

		//	The insertion point is the midpoint between them.

		x = left + (right - left) / 2;

		return new Point[] { new Point(x, BoundingRectangle.Top),
								 new Point(x, BoundingRectangle.Bottom) };
	}

	#endregion

	#region Properties

	public override LayoutElement Parent
	{
		set
		{
			// An ElementUI parent passes on its lane, and an ElementGroupUI parent becomes the
			// lane. Any other parent type leaves OwnerLane unchanged. The lane is set before
			// base.Parent.
			if (value == null)
				OwnerLane = null;
			else if (value is ElementUI)
				OwnerLane = ((ElementUI) value).OwnerLane;
			else if (value is ElementGroupUI)
				OwnerLane = (ElementGroupUI) value;

			base.Parent = value;
		}
	}

	public ElementGroupUI OwnerLane
	{
		get
		{
			return mHostColumn;
		}
		set
		{
			mHostColumn = value;
		}
	}

	public bool IsHidden
	{
		get
		{
			return mFilteredOut;
		}
		set
		{
			mFilteredOut = value;
		}
	}

	/// <summary>
	/// False when the model element is invisible or when IsHidden is set. A non-null Element must
	/// be ElementData, or the cast throws.
	/// </summary>
	public override bool IsVisible
	{
		get
		{
			// Note that we are invisible if our element is invisible.
			if (Element != null && !((ElementData) Element).IsVisible)
				return false;

			return !mFilteredOut;
		}
	}

	public virtual bool HasLifeline
	{
		get
		{
			return false;
		}
	}

	public override bool IsHeaderElementUI
	{
		get
		{
			return true;
		}
	}

	/// <summary>
	/// Null when Element is not ElementData.
	/// </summary>
	public new ElementData ElementModel
	{
		get
		{
			return Element as ElementData;
		}
	}

	public override ZLayer Layer
	{
		get
		{
			ZLayer layer = base.Layer;

			// Header elements are in the Header layer
			// by default.
			if (layer == ZLayer.Default)
				return ZLayer.Header;

			return layer;
		}
	}

	protected virtual ElementData.ElementAppearance ResolvedAppearance
	{
		get
		{
			return (ElementData.ElementAppearance) ResolvedElementAppearance;
		}
	}

	#endregion

	private ElementGroupUI mHostColumn = null;
	private bool mFilteredOut = false;
}
