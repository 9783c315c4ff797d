/*
 * Builds a tree of UI objects that mirrors a DiagramElement tree and handles drawing, hit testing,
 * searching and drag-and-drop placement over it. Update rebuilds the child UIs from the model's
 * sub-elements on structural changes and then updates every child, catching and reporting
 * exceptions so that one failing element does not stop the rest. Insertion positions are counted
 * as one before the first child plus each child's TotalInsertionPositionLocations.
 * LocateInsertionPosition resolves a position number either to the two child UIs around it or to
 * the child it falls inside, and the line, lookup and drop methods then descend into that child. A
 * UI holds sub-elements only when subElementUIList is non-null.
 */
using System;
using System.Collections;
using System.Drawing;
using Dalriza.SDB;
using Dalriza.SDB.Sequence;
using SequenceDiagramEditor;

public class DiagramElementUI : LayoutElement, IElementUIHost
{
	public static int DefaultMargin = 6;
	public static Color DropIndicatorColor = Color.Green;
	/// <summary>
	/// Null in this class, so a plain instance has no sub-elements; SupportsSubElements, drawing
	/// and every search depend on a subclass creating it. Entries follow the order of the model's
	/// SubElements.
	/// </summary>
	protected ArrayList subElementUIList = null;

	public DiagramElementUI()
	{

	}

	/// <summary>
	/// Child UIs are rebuilt only for StructuralChange or a later enum value. Every child is then
	/// updated with the same type, and the base update runs last, so children are always updated
	/// after being rebuilt.
	/// </summary>
	override public void Update(ModelUpdateEventType updateType)
	{
		if(Element != null)
		{
			if(updateType >= ModelUpdateEventType.StructuralChange)
			{
				try
				{
					BuildElementUIs(updateType);
				}
				catch(Exception ex)
				{
					ApplicationController.Instance.ReportError(ex, false);
				}
			}

			try
			{
				UpdateElementUIs(updateType);
			}
			catch(Exception ex)
			{
				ApplicationController.Instance.ReportError(ex, false);
			}
		}

		base.Update (updateType);
	}

	/// <summary>
	/// A container never draws itself directly: it runs PreDrawSubElements, the displayable
	/// children in list order (later ones paint over earlier ones), PostDrawSubElements and, for
	/// its own layer, its cut overlay. A leaf paints only when its Layer equals layer, so each
	/// layer pass paints a different set of leaves. Every step has its own try block, so a failure
	/// is reported and the rest still paint.
	/// </summary>
	public virtual void Draw(Graphics graphics, Rectangle clippingRect, ZLayer layer)
	{
		if(IsDisplayable)
		{
			if(SupportsSubElements)
			{
				try
				{
					PreDrawSubElements(graphics, clippingRect, layer);
				}
				catch(Exception ex)
				{
					ApplicationController.Instance.ReportError(ex, false);
				}

				foreach(DiagramElementUI elementUI in subElementUIList)
				{
					try
					{
						if(elementUI.IsDisplayable)
						{
							elementUI.Draw(graphics, clippingRect, layer);
						}
					}
					catch(Exception ex)
					{
						ApplicationController.Instance.ReportError(ex, false);
					}
				}

				try
				{
					PostDrawSubElements(graphics, clippingRect, layer);

					if (Layer == layer && DisplayAsCut)
					{
						DrawAsCut(graphics);
					}
				}
				catch(Exception ex)
				{
					ApplicationController.Instance.ReportError(ex, false);
				}
			}
			else
			{
				try
				{
					if(this.Layer == layer)
					{
						Draw(graphics, clippingRect);

						if(DisplayAsCut)
						{
							DrawAsCut(graphics);
						}
					}
				}
				catch(Exception ex)
				{
					ApplicationController.Instance.ReportError(ex, false);
				}
			}
		}
	}

	public override void Draw(Graphics graphics, Rectangle clippingRect)
	{
		base.Draw (graphics, clippingRect);
	}

	/// <summary>
	/// With the default ItemType of -1, this matches only -1.
	/// </summary>
	public virtual bool IsCompatibleItemType(long itemType)
	{
		return ItemType == itemType;
	}

	/// <summary>
	/// Descends while the location falls inside a child, then asks the innermost container for the
	/// lines between its two neighbours; this class returns an empty array in both cases.
	/// </summary>
	public Point[] GetInsertionPositionLinesAt(int insertionPointLocation)
	{
		if(SupportsSubElements)
		{
			DiagramElementUI prevElementUI;
			DiagramElementUI nextElementUI;
			bool isParent;
			int ipLocationWithinParent;

			LocateInsertionPosition(insertionPointLocation, true, false, out prevElementUI, out nextElementUI, out isParent, out ipLocationWithinParent);

			if(isParent)
			{
				return prevElementUI.GetInsertionPositionLinesAt(ipLocationWithinParent);
			}
			else
			{
				return GetInsertionPositionLines(prevElementUI, nextElementUI);
			}
		}

		Point[] lines = new Point[0];
		return lines;
	}

	/// <summary>
	/// Unlike the model's count, this does not check for a flow element: any UI with a child list
	/// counts one position plus its children's totals.
	/// </summary>
	public virtual int GetInsertionPositionLocations()
	{
		if(SupportsSubElements)
		{
			int ipCount = 1;

			foreach(DiagramElementUI child in subElementUIList)
			{
				ipCount += child.TotalInsertionPositionLocations;
			}

			return ipCount;
		}
		else
		{
			return 0;
		}
	}

	/// <summary>
	/// True when the location falls inside elementUI or inside one of its descendants along the
	/// descent path; a location between two children lies inside neither.
	/// </summary>
	public bool ContainsUIAtLocation(DiagramElementUI elementUI, int insertionPointLocation, bool ignoreInvisible)
	{
		if(SupportsSubElements)
		{
			DiagramElementUI prevElementUI;
			DiagramElementUI nextElementUI;
			bool isParent;
			int ipLocationWithinParent;

			LocateInsertionPosition(insertionPointLocation, false, ignoreInvisible, out prevElementUI, out nextElementUI, out isParent, out ipLocationWithinParent);

			if(isParent)
			{
				if(elementUI == prevElementUI)
				{
					return true;
				}

				return prevElementUI.ContainsUIAtLocation(elementUI, ipLocationWithinParent, ignoreInvisible);
			}
		}

		return false;
	}

	/// <summary>
	/// Descends to the innermost container holding the location, then returns the child after it
	/// when nextFlowElement is set and the child before it otherwise; either can be null at the
	/// ends.
	/// </summary>
	public DiagramElementUI GetElementUIAtLocation(int insertionPointLocation, bool nextFlowElement, bool ignoreInvisible)
	{
		if(SupportsSubElements)
		{
			DiagramElementUI prevElementUI;
			DiagramElementUI nextElementUI;
			bool isParent;
			int ipLocationWithinParent;

			LocateInsertionPosition(insertionPointLocation, false, ignoreInvisible, out prevElementUI, out nextElementUI, out isParent, out ipLocationWithinParent);

			if(isParent)
			{
				return prevElementUI.GetElementUIAtLocation(ipLocationWithinParent, nextFlowElement, ignoreInvisible);
			}
			else
			{
				if(nextFlowElement)
				{
					return nextElementUI;
				}

				return prevElementUI;
			}
		}

		return null;
	}

	virtual public bool ContainsInsertionPosition(Point point, bool checkForFreeElements)
	{
		return false;
	}

	/// <summary>
	/// Maps a point to a location by adding the totals of flow children until one reports the
	/// point. Inside a child, the child's own location + 1 is added, matching the nested-location
	/// rule; at a child's gap, the location before that child is kept. With both hooks returning
	/// false as they do here, the result is the sum of all flow children's totals, which is the
	/// end.
	/// </summary>
	virtual public int GetInsertionPositionLocation(Point point, bool checkForFreeElements)
	{
		int insertionPositionLocation = 0;

		if(SupportsSubElements)
		{
			foreach(DiagramElementUI elementUI in subElementUIList)
			{
				if(elementUI.IsFlowElementUI)
				{
					if(elementUI.ContainsInsertionPosition(point, checkForFreeElements))
					{
						insertionPositionLocation += elementUI.GetInsertionPositionLocation(point, checkForFreeElements) + 1;
						break;
					}
					else if(DoesElementUIContainIPPoint(elementUI, point, checkForFreeElements))
					{
						break;
					}
					else
					{
						insertionPositionLocation += elementUI.TotalInsertionPositionLocations;
					}
				}
			}
		}

		return insertionPositionLocation;
	}

	/// <summary>
	/// Checks this UI through the base first, then returns the first non-null answer from the
	/// children, depth-first.
	/// </summary>
	override public LayoutElement GetEquivalentElementUI(LayoutElement elementUI)
	{
		LayoutElement equiveElementUI = base.GetEquivalentElementUI (elementUI);

		if(equiveElementUI == null && SupportsSubElements)
		{
			foreach(DiagramElementUI child in SubElementUIs)
			{
				equiveElementUI = child.GetEquivalentElementUI (elementUI);

				if(equiveElementUI != null)
				{
					break;
				}
			}
		}

		return equiveElementUI;
	}

	/// <summary>
	/// Takes one hit from each displayable child subtree and keeps the one with the highest Layer;
	/// because the test is &gt;=, a tie goes to the later child, which is also the one painted on
	/// top. This UI answers only when no child was hit, it is selectable and HitTest(p) holds.
	/// </summary>
	virtual public DiagramElementUI GetSelectionElementUIAtPoint(Point p)
	{
		DiagramElementUI selectableElementUI = null;

		if(SupportsSubElements)
		{
			ArrayList list = new ArrayList();

			foreach(DiagramElementUI elementUI in subElementUIList)
			{
				if(elementUI.IsDisplayable)
				{
					DiagramElementUI results = elementUI.GetSelectionElementUIAtPoint(p);

					if(results != null)
					{
						list.Add(results);
					}
				}
			}

			ZLayer maxLayer = ZLayer.Default;

			foreach(DiagramElementUI results in list)
			{
				if(results.Layer >= maxLayer)
				{
					maxLayer = results.Layer;
					selectableElementUI = results;
				}
			}
		}

		if(selectableElementUI == null && IsSelectable && HitTest(p))
		{
			selectableElementUI = this;
		}

		return selectableElementUI;
	}

	/// <summary>
	/// Invalid at any point inside a dragged item. In a container, a location between children is
	/// accepted here and a location inside a child is passed down, with invisible children entered
	/// too because ignoreInvisible is true. A UI without sub-elements rejects every location.
	/// </summary>
	virtual public bool IsValidDropLocation(int insertionPointLocation, ArrayList dragItems)
	{
		if(dragItems.Contains(this))
		{
			return false;
		}

		if(SupportsSubElements)
		{
			DiagramElementUI prevElementUI;
			DiagramElementUI nextElementUI;
			bool isParent;
			int ipLocationWithinParent;

			LocateInsertionPosition(insertionPointLocation, true, true, out prevElementUI, out nextElementUI, out isParent, out ipLocationWithinParent);
			return !isParent || prevElementUI.IsValidDropLocation(ipLocationWithinParent, dragItems);
		}

		return false;
	}

	/// <summary>
	/// Descendants are checked before this UI, so the deepest matching UI wins; MatchesElement
	/// needs both the same element and IsMainElementUI.
	/// </summary>
	virtual public DiagramElementUI GetMatchingElementUI(DiagramElement element)
	{
		DiagramElementUI matchingElementUI = null;

		if(SupportsSubElements)
		{
			foreach(DiagramElementUI childElementUI in SubElementUIs)
			{
				matchingElementUI = childElementUI.GetMatchingElementUI(element);

				if(matchingElementUI != null)
				{
					break;
				}
			}
		}

		if(matchingElementUI == null && MatchesElement(element))
		{
			matchingElementUI = this;
		}

		return matchingElementUI;
	}

	virtual public bool MatchesElement(DiagramElement element)
	{
		return Element == element && IsMainElementUI;
	}

	/// <summary>
	/// Flow items get a FlowDragTool and free items a GhostDragTool; when preparation fails, the
	/// tool is disposed and null is returned. info must be a DiagramView2, or the cast throws
	/// InvalidCastException.
	/// </summary>
	virtual public IDragDropHandler GetDragEffect(DragContext info, Point p, bool copy)
	{
		if(IsFlowDragItem)
		{
			FlowDragTool dragEffect = new FlowDragTool (info);

			bool result = dragEffect.PrepareForDrag(((DiagramView2)info).DiagramView, this);

			if(!result)
			{
				dragEffect.Dispose();
				dragEffect = null;
			}

			return dragEffect;
		}
		else if(IsFreeElementUI)
		{
			GhostDragTool dragEffect = new GhostDragTool (info);

			bool result = dragEffect.PrepareForDrag (((DiagramView2)info).DiagramView, this, p);

			if(!result)
			{
				dragEffect.Dispose();
				dragEffect = null;
			}

			return dragEffect;
		}
		return null;
	}

	/// <summary>
	/// Union of this UI's Bounds with every child's GetBounds, recursively; each entry of
	/// subElementUIList must be a FlowElementUI, because the foreach casts it.
	/// </summary>
	public override Rectangle GetBounds()
	{
		if(SupportsSubElements)
		{
			int bottom = Bounds.Bottom;
			int right = Bounds.Right;
			int top = Bounds.Top;
			int left = Bounds.Left;

			foreach(FlowElementUI childElementUI in subElementUIList)
			{
				Rectangle childBounds = childElementUI.GetBounds();

				bottom = Math.Max(bottom, childBounds.Bottom);
				right = Math.Max(right, childBounds.Right);

				top = Math.Min(top, childBounds.Top);
				left = Math.Min(left, childBounds.Left);
			}

			return Rectangle.FromLTRB(left, top, right, bottom);
		}

		return base.GetBounds();
	}

	/// <summary>
	/// All four Find methods discard isParent; a null elementUI starts the search at the first
	/// direct child, or at the last one for the backward forms.
	/// </summary>
	public DiagramElementUI FindElementUI(DiagramElementUI elementUI, Type typeOf, bool onlyDisplayable)
	{
		bool isParent;

		return FindElementUICore(elementUI, typeOf, onlyDisplayable, out isParent, null);
	}

	public DiagramElementUI FindElementUIBackward(DiagramElementUI elementUI, Type typeOf, bool onlyDisplayable)
	{
		bool isParent;

		return FindElementUIBackwardCore(elementUI, typeOf, onlyDisplayable, out isParent, null);
	}

	public DiagramElementUI FindElementUIFiltered(DiagramElementUI elementUI, Type typeOf, bool onlyDisplayable, ElementPredicate filter)
	{
		bool isParent;

		return FindElementUICore(elementUI, typeOf, onlyDisplayable, out isParent, filter);
	}

	public DiagramElementUI FindElementUIBackwardFiltered(DiagramElementUI elementUI, Type typeOf, bool onlyDisplayable, ElementPredicate filter)
	{
		bool isParent;

		return FindElementUIBackwardCore(elementUI, typeOf, onlyDisplayable, out isParent, filter);
	}

	/// <summary>
	/// Pre-order listing in which a UI is added before its children; the children of a filtered-out
	/// UI are skipped along with it.
	/// </summary>
	public void CollectSubElementUIs(IList subElementUIs, bool mainElementUIs, bool selectableElements)
	{
		if(SupportsSubElements)
		{
			foreach(DiagramElementUI elementUI in SubElementUIs)
			{
				if(!mainElementUIs || elementUI.IsMainElementUI)
				{
					if(!selectableElements || elementUI.IsSelectable)
					{
						subElementUIs.Add(elementUI);

						elementUI.CollectSubElementUIs(subElementUIs, mainElementUIs, selectableElements);
					}
				}
			}
		}
	}

	/// <summary>
	/// Empty hooks that Draw calls before and after the children of a container.
	/// </summary>
	virtual protected void PreDrawSubElements(Graphics graphics, Rectangle clippingRect, ZLayer zLayer)
	{}

	virtual protected void PostDrawSubElements(Graphics graphics, Rectangle clippingRect, ZLayer zLayer)
	{}

	virtual protected void DrawAsCut(Graphics graphics)
	{
		if(Diagram != null && IsDisplayable)
		{
			DrawAsCut (graphics, this.Bounds, Diagram.DiagramBackgroundColor);
		}
	}

	/// <summary>
	/// Discards all child UIs and recreates one per model sub-element through
	/// Diagram.CreateElementUI. A null result is skipped, so the list can be shorter than the
	/// model's and list positions need not match model indices. Nothing happens unless both the
	/// model and the UI hold sub-elements.
	/// </summary>
	virtual protected void BuildElementUIs(ModelUpdateEventType updateType)
	{
		DiagramElement element = this.ElementModel;

		if(element != null && element.SupportsSubElements && SupportsSubElements)
		{
			subElementUIList.Clear();

			foreach(DiagramElement childElement in element.SubElements)
			{
				CreateAndAddElementUIs(childElement);
			}
		}
	}

	virtual protected void CreateAndAddElementUIs(DiagramElement element)
	{
		DiagramElementUI newElementUI = (DiagramElementUI)Diagram.CreateElementUI(element, this);

		if(newElementUI != null)
		{
			subElementUIList.Add(newElementUI);
		}
	}

	virtual protected void UpdateElementUIs(ModelUpdateEventType updateType)
	{
		if(SupportsSubElements)
		{
			foreach(DiagramElementUI elementUI in SubElementUIs)
			{
				elementUI.Update(updateType);
			}
		}
	}

	/// <summary>
	/// Walks the flow children that are insertion-position UIs, or every flow child when
	/// includeLocationParent is set, counting positions in ipLocation. It stops either at the first
	/// such child at or past the target, returning the gap's neighbours in prevElementUI and
	/// nextElementUI, or at a child whose range covers the target, returning that child in both
	/// with isParent true and the local location. For leaf children A and B: 0 gives (null, A), 1
	/// gives (A, B), 2 gives (B, null) and 3 gives (null, null).
	/// </summary>
	protected bool LocateInsertionPosition(int insertionPointLocation, bool includeLocationParent, bool ignoreInvisible, out DiagramElementUI prevElementUI, out DiagramElementUI nextElementUI, out bool isParent, out int ipLocationWithinParent)
	{
		prevElementUI = null;
		nextElementUI = null;
		DiagramElementUI includeLocationUI = null;

		int ipLocation = 0;
		bool locationReached = false;

		bool freeElement = true;

		isParent = false;
		ipLocationWithinParent = 0;

		int subElementBaseLocation = 0;
		int realIndex = 0;
		int eUICount = SubElementUIs.Count;

		// Holds ipLocation after the last counted child, which is the end location; targets up to
		// it resolve to the last child when the loop runs out.
		int unfilteredPrevElementIndex = 0;

		for(realIndex = 0; realIndex < eUICount; ++realIndex)
		{
			DiagramElementUI childElementUI = (DiagramElementUI)subElementUIList[realIndex];

			if(childElementUI.IsFlowElementUI)
			{
				if(childElementUI.IsInsertionPositionElementUI || includeLocationParent)
				{
					if(includeLocationUI != null)
					{
						prevElementUI = includeLocationUI;
					}
					else
					{
						prevElementUI = nextElementUI;
					}

					if(freeElement)
					{
						subElementBaseLocation = realIndex;
						nextElementUI = childElementUI;
						includeLocationUI = null;
					}
					else
					{
						includeLocationUI = childElementUI;
					}

					freeElement = true;

					if(ipLocation >= insertionPointLocation)
					{
						locationReached = true;
						break;
					}

					int childLocationCount = childElementUI.GetInsertionPositionLocations();

					// An invisible child is not entered unless ignoreInvisible is set, but its
					// positions are still counted, so a target inside it resolves to the gap that
					// follows it.
					if(!ignoreInvisible && !childElementUI.IsDisplayable)
					{}
					else if(ipLocation + childLocationCount >= insertionPointLocation)
					{
						prevElementUI = childElementUI;
						nextElementUI = childElementUI;
						locationReached = true;
						ipLocationWithinParent = insertionPointLocation - ipLocation - 1;
						isParent = true;
						break;
					}

					ipLocation += childElementUI.TotalInsertionPositionLocations;

					unfilteredPrevElementIndex = ipLocation;

					// A child admitted only through includeLocationParent adds no slot of its own,
					// so freeElement is cleared. The next admitted child is then held in
					// includeLocationUI instead of becoming nextElementUI, and moves into
					// prevElementUI one step later.
					if(!childElementUI.IsInsertionPositionElementUI)
					{
						if(includeLocationParent)
						{
							freeElement = false;
						}
					}
				}
			}
		}

		if(!locationReached)
		{
			if(insertionPointLocation <= unfilteredPrevElementIndex)
			{
				prevElementUI = nextElementUI;
				nextElementUI = null;
			}
			else
			{
				prevElementUI = null;
				nextElementUI = null;
			}
		}

		if(!ignoreInvisible && !isParent)  // check to see if next element is visible, if not, look further down the list
		{
			// An invisible prevElementUI is replaced by the nearest earlier displayable admitted
			// flow child, or by null when there is none.
			if(prevElementUI != null && !prevElementUI.IsDisplayable)
			{
				int index = SubElementUIs.IndexOf(prevElementUI) - 1;

				for(; index >= 0; --index)
				{
					prevElementUI = (DiagramElementUI)subElementUIList[index];

					if(prevElementUI.IsFlowElementUI && (prevElementUI.IsInsertionPositionElementUI || includeLocationParent) && prevElementUI.IsDisplayable)
					{
						break;
					}
				}

				if(index < 0)
				{
					prevElementUI = null;
				}
			}

			// The forward scan starts after the child that was last made nextElementUI.
			if(nextElementUI != null && !nextElementUI.IsDisplayable)
			{
				nextElementUI = null;

				int index;

				for(index = subElementBaseLocation + 1; index < eUICount; ++index)
				{
					nextElementUI = (DiagramElementUI)subElementUIList[index];

					if(nextElementUI.IsFlowElementUI && (nextElementUI.IsInsertionPositionElementUI || includeLocationParent) && nextElementUI.IsDisplayable)
					{
						break;
					}
				}

				if(index >= eUICount)
				{
					nextElementUI = null;
				}
			}
		}

		return locationReached;
	}

	/// <summary>
	/// Hook for GetInsertionPositionLinesAt; it returns no lines here.
	/// </summary>
	virtual protected Point[] GetInsertionPositionLines(DiagramElementUI prevElementUI, DiagramElementUI nextElementUI)
	{
		Point[] lines = new Point[0];
		return lines;
	}

	virtual protected bool DoesElementUIContainIPPoint(DiagramElementUI elementUI, Point point, bool checkForFreeElements)
	{
		return false;
	}

	/// <summary>
	/// Forward search for the next match after elementUI. Children ahead of it are searched
	/// recursively, and elementUI itself is skipped. Once elementUI turns out to be a direct child
	/// of this UI or of one of its children, that child (if it is the container) and every later
	/// child are tested without being entered, against typeOf, onlyDisplayable and filter, each of
	/// which is ignored when null. isParent comes back true only when elementUI is null or a direct
	/// child of this UI.
	/// </summary>
	protected DiagramElementUI FindElementUICore(DiagramElementUI elementUI, Type typeOf, bool onlyDisplayable, out bool isParent, ElementPredicate filter)
	{
		isParent = false;

		if(SupportsSubElements)
		{
			bool searching = true;

			foreach(DiagramElementUI childElementUI in subElementUIList)
			{
				if(searching)
				{
					if(elementUI == null || elementUI == childElementUI)
					{
						isParent = true;
						searching = false;

						if(elementUI != null)
						{
							continue;
						}
					}
					else
					{
						bool childIsParent;

						DiagramElementUI nextElementUI = childElementUI.FindElementUICore(elementUI, typeOf, onlyDisplayable, out childIsParent, filter);

						if(nextElementUI != null)
						{
							return nextElementUI;
						}
						else if(childIsParent)
						{
							searching = false;
						}
						else
						{
							continue;
						}
					}
				}

				if(typeOf == null || typeOf.IsInstanceOfType(childElementUI))
				{
					if(!onlyDisplayable || childElementUI.IsDisplayable)
					{
						if(filter == null || filter(childElementUI))
						{
							return childElementUI;
						}
					}
				}
			}
		}

		return null;
	}

	/// <summary>
	/// Same search as FindElementUICore, with the children walked from last to first.
	/// </summary>
	protected DiagramElementUI FindElementUIBackwardCore(DiagramElementUI elementUI, Type typeOf, bool onlyDisplayable, out bool isParent, ElementPredicate filter)
	{
		isParent = false;

		if(SupportsSubElements)
		{
			bool searching = true;
			int count = subElementUIList.Count;

			for(int index = count - 1; index >= 0; --index)
			{
				DiagramElementUI childElementUI = (DiagramElementUI)subElementUIList[index];

				if(searching)
				{
					if(elementUI == null || elementUI == childElementUI)
					{
						isParent = true;
						searching = false;

						if(elementUI != null)
						{
							continue;
						}
					}
					else
					{
						bool childIsParent;

						DiagramElementUI prevElementUI = childElementUI.FindElementUIBackwardCore(elementUI, typeOf, onlyDisplayable, out childIsParent, filter);

						if(prevElementUI != null)
						{
							return prevElementUI;
						}
						else if(childIsParent)
						{
							searching = false;
						}
						else
						{
							continue;
						}
					}
				}

				if(typeOf == null || typeOf.IsInstanceOfType(childElementUI))
				{
					if(!onlyDisplayable || childElementUI.IsDisplayable)
					{
						if(filter == null || filter(childElementUI))
						{
							return childElementUI;
						}
					}
				}
			}
		}

		return null;
	}

	/// <summary>
	/// Besides setting its own parent, reassigns this UI as the parent of every child UI.
	/// </summary>
	override public LayoutElement Parent
	{
		set
		{
			base.Parent = value;

			if(SupportsSubElements)
			{
				foreach(DiagramElementUI subElementUI in SubElementUIs)
				{
					subElementUI.Parent = this;
				}
			}
		}
	}

	/// <summary>
	/// Sub-element support follows from the list existing, not from the model element.
	/// </summary>
	virtual public bool SupportsSubElements
	{
		get { return subElementUIList != null; }
	}

	virtual public ArrayList SubElementUIs
	{
		get	{ return subElementUIList;}
	}

	/// <summary>
	/// Without a model element, a UI counts as both an insertion-position UI and a flow UI.
	/// </summary>
	virtual public bool IsInsertionPositionElementUI
	{
		get
		{
			return ElementModel == null || ElementModel.IsInsertionPositionElement;
		}
	}

	virtual public bool IsFlowElementUI
	{
		get
		{
			return ElementModel == null || ElementModel.IsFlowElement;
		}
	}

	virtual public bool IsFreeElementUI
	{
		get
		{
			return !IsFlowElementUI;
		}
	}

	virtual public int TotalInsertionPositionLocations
	{
		get
		{
			if(IsInsertionPositionElementUI)
			{
				return GetInsertionPositionLocations() + 1;
			}

			return GetInsertionPositionLocations() + 0;
		}
	}

	public IDiagramElementUI DiagramUI
	{
		get{return (IDiagramElementUI)Diagram;}
	}

	public DiagramElement ElementModel
	{
		get{return Element as DiagramElement;}
	}

	/// <summary>
	/// Header UIs map to Header; every other UI, body or not, maps to Body.
	/// </summary>
	public InsertionPositionArea InsertionPositionType
	{
		get
		{
			if(IsHeaderElementUI)
			{return InsertionPositionArea.Header;}
			else if(IsBodyElementUI)
			{return InsertionPositionArea.Body;}

			return InsertionPositionArea.Body;
		}
	}

	virtual public bool IsHeaderElementUI
	{
		get{return false;}
	}

	virtual public bool IsBodyElementUI
	{
		get{return false;}
	}

	virtual public long ItemType
	{
		get
		{
			return -1;
		}
	}

	virtual public long PageGroupType
	{
		get
		{
			return -1;
		}
	}

	virtual public bool IsFlowDragItem
	{
		get
		{
			return IsFlowElementUI;
		}
	}

	virtual public bool IsVisible
	{
		get{return true;}
	}

	/// <summary>
	/// Displayable follows IsVisible here, and IsSelectable and IsDraggable below follow
	/// IsDisplayable.
	/// </summary>
	virtual public bool IsDisplayable
	{
		get{return IsVisible;}
	}

	/// <summary>
	/// Read from the model element; Default when there is none.
	/// </summary>
	virtual public ZLayer Layer
	{
		get
		{
			if(ElementModel == null)
			{
				return ZLayer.Default;
			}

			return ElementModel.Layer;
		}
	}
	
	public override bool IsSelectable
	{
		get { return IsDisplayable; }
	}

	public override bool IsActivatable
	{
		get{return false;}
	}

	public override bool IsDraggable
	{
		get { return IsDisplayable; }
	}

	public override bool IsEditable
	{
		get{return false;}
	}

	public virtual bool IsGroup
	{
		get{return false;}
	}

}
