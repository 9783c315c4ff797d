using System;
using System.Collections;
using System.Drawing;
using System.Drawing.Drawing2D;
using Dalriza.SDB;
using Dalriza.SDB.Sequence;

/// <summary>
/// The view of a diagram's body: it holds the views of the body's elements, one lifeline under
/// each lifelined header element, and the guidelines the messages stand on; it lays the flow
/// elements out from top to bottom in their order and paints them layer by layer.
/// </summary>
public partial class BodyElementUI : DiagramElementUI
{
	/// <summary>Space above the first element and below the last.</summary>
	public static readonly Colour DefaultBodyMargin = Colour.Create(0.125, Colour.INCH);
	/// <summary>Space between two flow elements.</summary>
	public static readonly Colour DefaultElementSpacing = Colour.Create(0.1, Colour.INCH);
	/// <summary>The least height of a body.</summary>
	public static readonly Colour DefaultMinimumHeight = Colour.Create(0.5, Colour.INCH);

	private ArrayList m_lifelines = new ArrayList();
	private ArrayList m_guidelines = new ArrayList();
	private bool m_buildingLifelines;
	private int m_lifelineBottom;

	public BodyElementUI()
	{
		subElementUIList = new ArrayList();
	}

	#region Building
	public override void Update(ModelUpdateEventType updateType)
	{
		BuildLifelines(updateType);
		base.Update(updateType);
		BuildGuidelines();
	}

	/// <summary>
	/// One lifeline under each header element that has one (left to right).
	/// </summary>
	protected virtual void BuildLifelines(ModelUpdateEventType updateType)
	{
		m_lifelines.Clear();
		ElementGroupUI header = HeaderUI;
		if (header == null || Diagram == null)
			return;
		foreach (ElementUI headerElement in header.GetLifelinedElements(true))
		{
			Lifeline2 lifeline = CreateElementUI(StringDecoder.DecodeString("\u00185>#\u00163<?634?"), this) as Lifeline2;
			if (lifeline == null)
				lifeline = new Lifeline2();
			lifeline.SetContext(Diagram);
			lifeline.Parent = this;
			lifeline.Element = headerElement.Element;
			lifeline.HeaderUI = headerElement;
			lifeline.Update(updateType);
			m_lifelines.Add(lifeline);
		}
	}

	/// <summary>
	/// The guidelines of the guidelined elements, shared where elements allow it.
	/// </summary>
	protected virtual void BuildGuidelines()
	{
		m_guidelines.Clear();
		int identifier = 0;
		foreach (DiagramElementUI child in subElementUIList)
		{
			GuidelinedElementUI guidelined = child as GuidelinedElementUI;
			if (guidelined != null)
				identifier = guidelined.CreateGuidelineUIs(identifier, m_guidelines, false);
		}
	}

	/// <summary>
	/// A view of the kind the key names, for a view inside the body.
	/// </summary>
	public LayoutElement CreateElementUI(string key, LayoutElement parent)
	{
		return Diagram == null ? null : Diagram.CreateElementUI(key, parent);
	}
	#endregion

	#region Lifelines
	/// <summary>
	/// The header's view, which places the lifelines.
	/// </summary>
	public ElementGroupUI HeaderUI
	{
		get
		{
			IDiagramElementUI host = Diagram as IDiagramElementUI;
			return host == null ? null : host.HeaderUI;
		}
	}

	public ArrayList Lifelines
	{
		get {return m_lifelines;}
	}

	public ArrayList Guidelines
	{
		get {return m_guidelines;}
	}

	/// <summary>
	/// The lifeline of a header element, or null.
	/// </summary>
	public Lifeline2 FindLifeline(ElementData element)
	{
		if (element == null)
			return null;
		foreach (Lifeline2 lifeline in m_lifelines)
		{
			if (lifeline.Element == element)
				return lifeline;
		}
		return null;
	}

	/// <summary>
	/// True while the layout follows the lifelines down to where they end.
	/// </summary>
	public bool IsBuildingLifelines
	{
		get {return m_buildingLifelines;}
	}

	/// <summary>
	/// Where the lifelines end.
	/// </summary>
	public int LifelineBottom
	{
		get {return m_lifelineBottom;}
	}

	/// <summary>
	/// Notes how far down an element reaches on the lifelines.
	/// </summary>
	public void SetLifelineRange(FlowElementUI element, int top, Rectangle parent)
	{
		m_lifelineBottom = Math.Max(m_lifelineBottom, Math.Max(top, element.DiagramRectangle.Bottom));
	}

	/// <summary>
	/// The room an element on a lifeline has to its left and right: up to half the distance to
	/// the neighbouring lifelines (to the body's edges for the outer ones).
	/// </summary>
	public void GetRouteExtents(FlowElementUI element, Lifeline2 lifeline, Guideline2 guideline, out int availLeft, out int availRight, bool shared)
	{
		int x = lifeline.Location.X;
		int left = Bounds.Left;
		int right = Bounds.Right;
		foreach (Lifeline2 other in m_lifelines)
		{
			if (other == lifeline || !other.IsVisible)
				continue;
			int otherX = other.Location.X;
			if (otherX < x)
				left = Math.Max(left, (x + otherX) / 2);
			else if (otherX > x)
				right = Math.Min(right, (x + otherX) / 2);
		}
		int margin = DefaultMargin;
		availLeft = Math.Max(margin, x - left - margin);
		availRight = Math.Max(margin, right - x - margin);
	}

	/// <summary>
	/// Half of it stands above and half below a guideline between two elements.
	/// </summary>
	public int GetGuidelineSpacing()
	{
		return Diagram == null ? 0 : Diagram.PerformDUScaling(DefaultElementSpacing, true);
	}

	public static bool AreOnSharedGuideline(FlowElementUI first, FlowElementUI second)
	{
		GuidelinedElementUI a = first as GuidelinedElementUI;
		GuidelinedElementUI b = second as GuidelinedElementUI;
		return a != null && b != null && a.ElementModel() != null && a.ElementModel() == b.ElementModel();
	}
	#endregion

	#region Layout
	/// <summary>
	/// Places the lifelines under their header elements.
	/// </summary>
	public void Layout()
	{
		foreach (Lifeline2 lifeline in m_lifelines)
			lifeline.PlaceUnderHeader(Bounds.Top);
	}

	public int LeftControlWidth {get {return 0;}}
	public int LeftUnassignedWidth {get {return 0;}}
	public int RightControlWidth {get {return 0;}}
	public int RightUnassignedWidth {get {return 0;}}

	public override Size MinimumRequiredSize()
	{
		// Flows across the header and under its lifelines: the printer asks before it places the body.
		Rectangle saved = Bounds;
		Bounds = new Rectangle(HeaderUI.Bounds.Left, saved.Top, HeaderUI.Bounds.Width, saved.Height);
		Layout();
		int height = FlowElements(new Rectangle(Bounds.Left, 0, Math.Max(Bounds.Width, 1), 0));
		Bounds = saved;
		int minimum = Diagram == null ? 0 : Diagram.PerformDUScaling(DefaultMinimumHeight, true);
		return new Size(saved.Width, Math.Max(height, minimum));
	}

	public override void PositionElements()
	{
		Layout();
		m_buildingLifelines = false;
		m_lifelineBottom = Bounds.Top;
		int bottom = FlowElements(Bounds);
		m_lifelineBottom = Math.Max(Bounds.Bottom, Bounds.Top + bottom);
		foreach (Lifeline2 lifeline in m_lifelines)
			lifeline.SetRange(Bounds.Top, m_lifelineBottom);
		foreach (Guideline2 guideline in m_guidelines)
			guideline.SetExtent(Bounds.Left, Bounds.Right);
		foreach (DiagramElementUI child in subElementUIList)
		{
			FlowElementUI flow = child as FlowElementUI;
			if (flow != null && flow.IsDisplayable)
				flow.PostLayoutProcessing(Bounds);
		}
	}

	/// <summary>
	/// Lays the flow elements out from the area's top, each below the one before, then the freely placed ones
	/// (beside the flow elements as laid out); returns the height they take (margins included).
	/// </summary>
	protected int FlowElements(Rectangle area)
	{
		if (Diagram == null)
			return 0;
		int margin = Diagram.PerformDUScaling(DefaultBodyMargin, true);
		int spacing = Diagram.PerformDUScaling(DefaultElementSpacing, true);
		Rectangle flowArea = new Rectangle(area.Left, area.Top + margin, area.Width, area.Height);
		FlowElementUI previous = null;
		int bottom = area.Top + margin;
		foreach (DiagramElementUI child in subElementUIList)
		{
			FlowElementUI flow = child as FlowElementUI;
			if (flow == null || !flow.IsDisplayable || flow.IsFreeLayout)
				continue;
			flow.ComputeFlowRectangle(previous, flowArea, 2 * spacing, spacing);
			flow.PositionElements();
			bottom = Math.Max(bottom, flow.GetBottomForFlowSpacing());
			previous = flow;
		}
		foreach (DiagramElementUI child in subElementUIList)
		{
			FlowElementUI flow = child as FlowElementUI;
			if (flow != null && flow.IsDisplayable && flow.IsFreeLayout)
			{
				flow.PerformFixedLayout(area, area.Location);
				flow.PositionElements();
			}
		}
		return bottom + margin - area.Top;
	}
	#endregion

	#region Segments of the body
	private ElementStripLayout m_scenarios;
	private ElementStripLayout m_bodyLayout;
	private object m_guidelineSegment;

	/// <summary>
	/// The strip beside the body where scenario braces stand.
	/// </summary>
	public ElementStripLayout ScenariosLayer
	{
		get
		{
			if (m_scenarios == null)
				m_scenarios = CreateStrip();
			return m_scenarios;
		}
	}

	/// <summary>
	/// The strip of the body itself where braces over the body stand.
	/// </summary>
	public ElementStripLayout BodyLayout
	{
		get
		{
			if (m_bodyLayout == null)
				m_bodyLayout = CreateStrip();
			return m_bodyLayout;
		}
	}

	private ElementStripLayout CreateStrip()
	{
		ElementStripLayout strip = CreateElementUI(StringDecoder.DecodeString("\u001D/..?(\t?=7?4."), this) as ElementStripLayout;
		if (strip == null)
		{
			strip = new ElementStripLayout();
			strip.SetContext(Diagram);
			strip.Parent = this;
		}
		strip.Bounds = Bounds;
		return strip;
	}

	/// <summary>
	/// The key of the segment the last brace took.
	/// </summary>
	public object GuidelineSegment
	{
		get {return m_guidelineSegment;}
	}

	/// <summary>
	/// Takes a segment of the scenario strip for a brace, under its id.
	/// </summary>
	public void AllocateBodyFlowSegment(object id, int width)
	{
		ScenariosLayer.UpsertElement(false, id, null, Math.Max(1, width));
		m_guidelineSegment = id;
	}

	/// <summary>
	/// Takes a segment of the body strip (a double bar across the body).
	/// </summary>
	public void AllocateSegment()
	{
		m_guidelineSegment = new object();
		BodyLayout.AddElement(false, m_guidelineSegment, null, 1);
	}

	/// <summary>
	/// How far below the body's top a view stands.
	/// </summary>
	public int GetComponentOffsetFromTop(LayoutElement element)
	{
		return element.Bounds.Top - Bounds.Top;
	}

	/// <summary>
	/// The width of the body's border.
	/// </summary>
	public int GetBorderWidth()
	{
		return 1;
	}

	/// <summary>
	/// Reserves a segment of the body (not of a lifeline) for an asynchronous block.
	/// </summary>
	public void Reserve(bool outer, bool left, object key, object owner, int length)
	{
		if (key != null)
			m_reserved[key] = length;
	}

	private Hashtable m_reserved = new Hashtable();

	/// <summary>
	/// A second view of a block for the other lifeline it reserves a segment on.
	/// </summary>
	public OperationShape Duplicate(OperationShape shape)
	{
		OperationShape copy = CreateElementUI(shape.Element) as OperationShape;
		if (copy != null)
			copy.Update(ModelUpdateEventType.ContentChange);
		return copy;
	}

	private LayoutElement CreateElementUI(Element2 element)
	{
		return Diagram == null ? null : Diagram.CreateElementUI(element, this);
	}

	/// <summary>
	/// Where on its lifeline an element stands in time: the lifeline's x and the element's top.
	/// </summary>
	public void FindTimePoint(FlowElementUI element, Lifeline2 lifeline, Rectangle box, out int x, out int y, bool flow)
	{
		x = lifeline == null ? box.Left : lifeline.Location.X;
		y = flow ? element.DiagramRectangle.Top : box.Top;
	}

	/// <summary>
	/// The documentation notes of the body's scenarios (its braces), in order.
	/// </summary>
	public ArrayList GetBodies()
	{
		ArrayList notes = new ArrayList();
		foreach (DiagramElementUI child in subElementUIList)
		{
			DocumentedElement scenario = child.Element as DocumentedElement;
			if (scenario != null)
				notes.Add(new BodyDocumentationNote(scenario.Name, scenario.Documentation));
		}
		return notes;
	}
	#endregion

	#region Painting
	protected override void PreDrawSubElements(Graphics graphics, Rectangle clippingRect, ZLayer layer)
	{
		if (layer == ZLayer.Lifeline)
		{
			foreach (Lifeline2 lifeline in m_lifelines)
			{
				if (lifeline.IsVisible)
					lifeline.Draw(graphics, clippingRect);
			}
		}
		else if (layer == ZLayer.Guideline)
		{
			foreach (Guideline2 guideline in m_guidelines)
				guideline.Draw(graphics, clippingRect);
		}
	}

	/// <summary>
	/// Paints the part of the body that falls on a page.
	/// </summary>
	public void PrintPage(int page, Size printSize, Graphics graphics, Size pageSize, Dalriza.SDE.SlotList slots, int top, ZLayer layer)
	{
		GraphicsState state = graphics.Save();
		try
		{
			int offset = ComputeOffsetForPage(page, printSize, slots, top);
			Dalriza.SDE.SlotRecord slot = slots.ItemAt((page - 1) % printSize.Height);
			int left = (page - 1) / printSize.Height * pageSize.Width;
			graphics.TranslateTransform(-left, -offset);
			graphics.SetClip(new Rectangle(left, slot.Y, pageSize.Width, slot.Height), CombineMode.Intersect);
			Draw(graphics, Rectangle.Empty, layer);
		}
		finally
		{
			graphics.Restore(state);
		}
	}

	/// <summary>
	/// How far the body moves up on a page so that the page's slot of it (pages follow each other
	/// down the body, a row of them for a diagram wider than a page) stands under the heads, which
	/// the page draws moved up by top.
	/// </summary>
	public int ComputeOffsetForPage(int page, Size printSize, Dalriza.SDE.SlotList slots, int top)
	{
		return slots.ItemAt((page - 1) % printSize.Height).Y - Bounds.Top + top;
	}

	public bool DisplayElementDocumentationDataTips
	{
		get
		{
			IDiagramElementUI host = Diagram as IDiagramElementUI;
			return host != null && host.DisplayElementDocumentationDataTips;
		}
	}
	#endregion

	public new SequenceBody ElementModel
	{
		get {return Element as SequenceBody;}
	}

	public override bool IsSelectable
	{
		get {return false;}
	}

	public override bool IsDraggable
	{
		get {return false;}
	}

	public override bool IsBodyElementUI
	{
		get {return true;}
	}

	/// <summary>
	/// An insertion position is drawn across the body as across a flow element that holds others.
	/// </summary>
	protected override Point[] GetInsertionPositionLines(DiagramElementUI prevUI, DiagramElementUI nextUI)
	{
		return FlowElementUI.GetInsertionPositionLines(DiagramRectangle, this, prevUI, nextUI);
	}

	/// <summary>
	/// A point above the middle of a shown element is an insertion position before it (the body's
	/// elements run downwards, as within a flow element).
	/// </summary>
	protected override bool DoesElementUIContainIPPoint(DiagramElementUI elementUI, Point point, bool checkForFreeElements)
	{
		if (!elementUI.IsDisplayable)
			return false;
		Rectangle area = elementUI.DiagramRectangle;
		return point.Y < (area.Top + area.Bottom) / 2;
	}
}
