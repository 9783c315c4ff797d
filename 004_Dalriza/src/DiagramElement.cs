/*
 * Keeps diagram elements in a tree of sub-elements and numbers the gaps between flow children as
 * insertion positions, so that inserting, locating, replacing and paste adjustment share one
 * counting scheme: a container has one position before its first child plus each child's
 * TotalInsertionPositions. InsertElementAtLocation, GetElementLocation and
 * AdjustPasteLocationForCutElements skip free (non-flow) children as they step through positions,
 * while BringToFront and SendToBack reorder only free children. Structural edits mark the changed
 * element dirty with ModelUpdateEventType.StructuralChange. Copy makes a deep copy by creating a
 * fresh instance and filling it from this one through Save, recursing over the children and
 * recording each template/copy pair in the ElementMapper.
 */
using System;
using System.Collections;
using Dalriza;
using Dalriza.SDB;
using Dalriza.SDB.Sequence;

public abstract class DiagramElement : Element2
{
	abstract public string ElementTypeName {get;}
	#region protected data elements
	/// <summary>
	/// Z layer of the element; Save and Restore copy it directly with no notification, while the
	/// Layer setter also marks a structural change.
	/// </summary>
	protected ZLayer elementLayer = ZLayer.Default;
	#endregion protected data elements

	#region constructors
	public DiagramElement() {}
	#endregion constructors

	#region public methods
	/// <summary>
	/// The new instance starts from CreateInstance and is filled by InitializeFromTemplate, so the
	/// copy includes the whole sub-element tree and context ends up mapping every template element
	/// to its copy.
	/// </summary>
	virtual public DiagramElement Copy(ElementMapper context)
	{
		DiagramElement newSDElement = (DiagramElement) CreateInstance();

		newSDElement.InitializeFromTemplate(this, context);

		return newSDElement;
	}
	/// <summary>
	/// Copies this element's state into other, base state first and then the layer; Restore copies
	/// in the opposite direction, and a target that is not a DiagramElement gets only the base
	/// state.
	/// </summary>
	public override void Save (Element2 other)
	{
		base.Save (other);

		DiagramElement otherSDElement = other as DiagramElement;
		if(otherSDElement != null)
		{
			otherSDElement.elementLayer = elementLayer;
		}
	}

	public override void Restore (Element2 other)
	{
		base.Restore (other);

		DiagramElement otherSDElement = other as DiagramElement;
		if(otherSDElement != null)
		{
			elementLayer = otherSDElement.elementLayer;
		}
	}
	#endregion public methods

	#region Operation Support
	#region Insertion Position Support
	/// <summary>
	/// Counts one position ahead of the first child plus every child's TotalInsertionPositions;
	/// non-containers and non-flow elements count 0. For example, a flow container holding two
	/// children that each report 0 positions and are insertion-position elements returns 1 + 1 + 1
	/// = 3, and its own TotalInsertionPositions is then 4.
	/// </summary>
	virtual public int GetInsertionPositions()
	{
		if(SupportsSubElements && IsFlowElement)
		{
			int ipCount = 1;

			foreach(DiagramElement child in SubElements)
			{
				ipCount += child.TotalInsertionPositions;
			}

			return ipCount;
		}
		else
		{
			return 0;
		}
	}

	/// <summary>
	/// Walks the flow children, with ipLocation as the position number and realIndex as the list
	/// index; free children advance only realIndex. The element goes before the first child reached
	/// at or past the target, into a child whose range covers the target, or at the end if neither
	/// happens. With two leaf flow children A and B, location 0 inserts before A, 1 between A and B
	/// and 2 after B.
	/// </summary>
	virtual public void InsertElementAtLocation(int insertionPointLocation, DiagramElement newElement)
	{
		if(SupportsSubElements)
		{
			int ipLocation = 0;
			int realIndex = 0;
			bool locationReached = false;

			foreach(DiagramElement child in SubElements)
			{
				if(!child.IsFlowElement)
				{
					++realIndex;
					continue;
				}

				if(ipLocation >= insertionPointLocation)
				{
					SubElements.Insert(realIndex, newElement);
					newElement.Parent = this;
					locationReached = true;
					break;
				}

				int childLocationCount = child.GetInsertionPositions();

				// A child is entered only when its own positions reach the target; location
				// ipLocation + 1 is the child's position 0, hence the - 1 below. Example: at
				// ipLocation 0, a child with 3 positions and a target of 2 receives location 1,
				// right after its first child.
				if(ipLocation + childLocationCount >= insertionPointLocation)
				{
					int newLocation = insertionPointLocation - ipLocation - 1;
					child.InsertElementAtLocation(newLocation, newElement);
					locationReached = true;
					break;
				}
				else
				{
					ipLocation += child.TotalInsertionPositions;
					++realIndex;
				}
			}

			if(!locationReached)
			{
				SubElements.Add(newElement);
				newElement.Parent = this;
			}

			// Raised on this element even when a descendant did the insertion and set the parent
			// itself.
			SetDirty(ModelUpdateEventType.StructuralChange);
		}
	}

	/// <summary>
	/// Places newElement in parent directly after prevFlowElement, at the front when
	/// prevFlowElement is null, or at the end when prevFlowElement is not a direct child. When
	/// parent is another element the call goes down depth-first and stops at the first child that
	/// accepts it; false means no child accepted it or this element holds no sub-elements.
	/// </summary>
	virtual public bool InsertElementAfter(DiagramElement newElement, DiagramElement parent, DiagramElement prevFlowElement)
	{
		if(SupportsSubElements)
		{
			bool success = false;

			if(parent == null || parent == this)
			{
				if(prevFlowElement == null)
				{
					SubElements.Insert(0, newElement);
					success = true;
				}
				else
				{
					int index = 0;

					foreach(DiagramElement child in SubElements)
					{
						if(child == prevFlowElement)
						{
							SubElements.Insert(index + 1, newElement);
							success = true;
							break;
						}
						else
						{
							++index;
						}
					}

					if(!success)
					{
						SubElements.Add(newElement);
						success = true;
					}
				}
			}
			else
			{
				foreach(DiagramElement child in SubElements)
				{
					if(child.InsertElementAfter(newElement, parent, prevFlowElement))
					{
						return true;
					}
				}
			}

			// Only reached with success when this element is the parent, since the recursive path
			// has already returned.
			if(success)
			{
				SetDirty(ModelUpdateEventType.StructuralChange);
				newElement.Parent = this;
				return true;
			}
		}
		return false;
	}
	#endregion Insertion Position Support

	#region Drag and Drop Support
	/// <summary>
	/// Shifts a paste location back by the positions that cut flow children ahead of it will give
	/// up, recursing into uncut children so that cut descendants count too; baseLocation is this
	/// element's own position, so its first child starts at baseLocation + 1. Example with
	/// baseLocation -1: children A (cut, 1 position) and B (1 position) with location 2 give 2 - 1
	/// = 1. The result never goes below 0.
	/// </summary>
	virtual public int AdjustPasteLocationForCutElements(ArrayList cutElements, int baseLocation, int location)
	{
		if(SupportsSubElements)
		{
			int currLocation = baseLocation + 1;
			int adjustedLocation = location;

			foreach(DiagramElement child in SubElements)
			{
				if(!child.IsFlowElement)
				{
					continue;
				}

				if(currLocation >= location)
				{
					break;
				}

				if(cutElements.Contains(child))
				{
					adjustedLocation -= child.TotalInsertionPositions;
				}
				else
				{
					adjustedLocation = child.AdjustPasteLocationForCutElements(cutElements, currLocation, adjustedLocation);
				}

				currLocation += child.TotalInsertionPositions;
			}

			adjustedLocation = Math.Max(adjustedLocation, 0);

			return adjustedLocation;
		}

		return location;
	}

	/// <summary>
	/// Two flow elements swap by insertion-position location, so the new one lands where the old
	/// one was counted once the old one is removed. Otherwise the new element takes the old one's
	/// list index, or goes through AddElement when IndexOf finds no direct child. In both cases
	/// ElementReplaced then runs over this subtree, and false means nothing was replaced.
	/// </summary>
	virtual public bool ReplaceElement(DiagramElement oldElement, DiagramElement newElement)
	{
		if(SupportsSubElements)
		{
			if(oldElement.IsFlowElement && newElement.IsFlowElement)
			{
				int index = GetElementLocation(oldElement);

				if(index >= 0)
				{
					RemoveElement(oldElement);
					InsertElementAtLocation(index, newElement);
					ElementReplaced(oldElement, newElement);
					return true;
				}
			}
			else if(Contains(oldElement))
			{
				int index = SubElements.IndexOf(oldElement);
				RemoveElement(oldElement);
				if(index >= 0)
				{
					// the new element takes the old one's place (a lifeline keeps its column)
					SubElements.Insert(index, newElement);
					newElement.Parent = this;
					SetDirty(ModelUpdateEventType.StructuralChange);
				}
				else
				{
					AddElement(newElement);
				}
				ElementReplaced(oldElement, newElement);
				return true;
			}
		}

		return false;
	}
	#endregion Drag and Drop Support

	#region Model Element Deletion Support
	// Attempts to delete a model element from elements and sub elements
	virtual public object DeleteElement(DiagramElement element, ref bool success, bool breakDependencies)
	{
		// Only the outermost call can break dependencies, because recursive calls pass false, yet
		// every ancestor on the path to the removed element still marks itself dirty. The result
		// stays null unless breakDependencies is set and the element was found.
		object deleteDependencies = null;

		success = false;

		if(SupportsSubElements)
		{
			if(SubElements.Contains(element))
			{
				SubElements.Remove(element);
				element.Parent = null;
				success = true;
			}
			else
			{
				foreach(DiagramElement child in SubElements)
				{
					child.DeleteElement(element, ref success, false);

					if(success)
					{
						break;
					}
				}
			}

			if(success)
			{
				SetDirty(ModelUpdateEventType.StructuralChange);

				if(breakDependencies)
				{
					deleteDependencies = BreakDeleteDependencies(element);
				}
			}
		}

		return deleteDependencies;
	}

	/// <summary>
	/// Collects, per child, whatever that child returns for childElement and skips nulls; a
	/// container returns a Hashtable keyed by child (possibly empty) and a non-container returns
	/// null. RestoreDeleteDependencies reads this same shape back.
	/// </summary>
	virtual public object BreakDeleteDependencies(DiagramElement childElement)
	{
		if(SupportsSubElements)
		{
			Hashtable deleteDependencies = new Hashtable();

			foreach(DiagramElement child in SubElements)
			{
				object childDependency = child.BreakDeleteDependencies(childElement);

				if(childDependency != null)
				{
					deleteDependencies[child] = childDependency;
				}
			}

			return deleteDependencies;
		}

		return null;
	}

	/// <summary>
	/// Hands each child the entry stored under it; Hashtable yields null for a child with no entry,
	/// and a dependency object that is not a Hashtable is ignored.
	/// </summary>
	virtual public void RestoreDeleteDependencies(DiagramElement childElement, object deleteDependency)
	{
		if(SupportsSubElements)
		{
			Hashtable deleteDependencies = deleteDependency as Hashtable;

			if(deleteDependencies != null)
			{
				foreach(DiagramElement child in SubElements)
				{
					child.RestoreDeleteDependencies(childElement, deleteDependencies[child]);
				}
			}
		}
	}
	#endregion

	#region General Element Support
	/// <summary>
	/// Returns the insertion-position location of child within this element, or -1 if it is not in
	/// the subtree: a direct child sits at the count of positions before it, and a descendant at
	/// that count + 1 + its location inside that child. Example: with children A (1 position) then
	/// C, and X first in C, X is at 1 + 0 + 1 = 2, which InsertElementAtLocation maps back to
	/// position 0 of C.
	/// </summary>
	virtual public int GetElementLocation(DiagramElement child)
	{
		if(SupportsSubElements)
		{
			int elementInsertionPointLocation = 0;

			foreach(DiagramElement childElement in SubElements)
			{
				if(childElement == child)
				{
					return elementInsertionPointLocation;
				}

				int childLocation = childElement.GetElementLocation(child);

				if(childLocation >= 0)
				{
					return elementInsertionPointLocation + childLocation + 1;
				}

				if(childElement.IsFlowElement)
				{
					elementInsertionPointLocation += childElement.TotalInsertionPositions + 0;
				}
			}
		}

		return -1;
	}

	virtual public bool InitializeFromCompatibleElement(DiagramElement compatibleElement)
	{
		return false;
	}

	/// <summary>
	/// Only forwards the notice to every child; the element itself does nothing here.
	/// </summary>
	virtual public void ElementReplaced(DiagramElement oldElement, DiagramElement newElement)
	{
		if(SupportsSubElements)
		{
			foreach(DiagramElement child in SubElements)
			{
				child.ElementReplaced(oldElement, newElement);
			}
		}
	}
	#endregion
	#endregion

	#region Copy Support
	/// <summary>
	/// Copy and cut selections differ only in the flag passed to SetExpanded.
	/// </summary>
	public SequenceElementList CreateSelectionCopy(ArrayList roots)
	{
		SequenceElementList selection = new SequenceElementList(OwningSheet);
		selection.SetExpanded(false);
		CollectUnselectedElementsToSelection(roots, selection);
		return selection;
	}

	public SequenceElementList CreateSelectionCut(ArrayList roots)
	{
		SequenceElementList selection = new SequenceElementList(OwningSheet);
		selection.SetExpanded(true);
		CollectUnselectedElementsToSelection(roots, selection);
		return selection;
	}

	/// <summary>
	/// Recurses through flow children and children outside roots; a free child that is in roots is
	/// added only when no entry of roots reports that it contains the child.
	/// </summary>
	public void CollectUnselectedElements(ArrayList roots, ArrayList selection)
	{
		if(SupportsSubElements)
		{
			foreach(DiagramElement child in SubElements)
			{
				if(child.IsFlowElement || !roots.Contains(child))
				{
					child.CollectUnselectedElements(roots, selection);
				}
				else
				{
					bool foundInChild = false;

					foreach(Element2 modelObject in roots)
					{
						if(modelObject.Contains(child))
						{
							foundInChild = true;
							break;
						}
					}

					if(!foundInChild)
					{
						selection.Add(child);
					}
				}
			}
		}
	}
	#endregion

	#region public hierarchy access/modifier methods
	/// <summary>
	/// Applies only to free children. The child moves to the end of its direct parent's list, and
	/// DiagramElementUI rebuilds its UI list in this order and paints it in list order, so the
	/// child paints last. When the child is not direct, every child is asked in turn.
	/// </summary>
	public virtual void BringToFront(DiagramElement child)
	{
		if(SupportsSubElements && !child.IsFlowElement)
		{
			if(SubElements.Contains(child))
			{
				SubElements.Remove(child);
				SubElements.Add(child);
				SetDirty(ModelUpdateEventType.StructuralChange);
			}
			else
			{
				foreach(DiagramElement element in SubElements)
				{
					element.BringToFront(child);
				}
			}
		}
	}

	/// <summary>
	/// Same search as BringToFront, but the child moves to index 0, so it paints first.
	/// </summary>
	public virtual void SendToBack(DiagramElement child)
	{
		if(SupportsSubElements && !child.IsFlowElement)
		{
			if(SubElements.Contains(child))
			{
				SubElements.Remove(child);
				SubElements.Insert(0, child);
				SetDirty(ModelUpdateEventType.StructuralChange);
			}
			else
			{
				foreach(DiagramElement element in SubElements)
				{
					element.SendToBack(child);
				}
			}
		}
	}
	#endregion public hierarchy access/modifier methods

	#region Alignment support

	/// <summary>
	/// Depth-first search that returns the element whose own list holds element, or null.
	/// </summary>
	public virtual DiagramElement GetContainer(DiagramElement element)
	{
		if(SupportsSubElements)
		{
			foreach(DiagramElement child in SubElements)
			{
				if(child == element)
				{
					return this;
				}

				DiagramElement childContainer = child.GetContainer(element);

				if(childContainer != null)
				{
					return childContainer;
				}
			}
		}

		return null;
	}

	public DiagramElement GetPreviousFreeElement(DiagramElement element)
	{
		bool found = false;

		return GetPreviousFreeElementInContainer(element, ref found);
	}

	/// <summary>
	/// found becomes true once element is seen anywhere below, and the answer is the last free
	/// sibling listed before element in its own container, or null when none precedes it.
	/// prevElement is tracked per level, so free elements from other containers never qualify.
	/// </summary>
	public virtual DiagramElement GetPreviousFreeElementInContainer(DiagramElement element, ref bool found)
	{
		if(SupportsSubElements)
		{
			DiagramElement prevElement = null;

			foreach(DiagramElement child in SubElements)
			{
				if(child == element)
				{
					found = true;
					return prevElement;
				}

				if(child.IsFreeElement)
				{
					prevElement = child;
				}

				DiagramElement childPrevElement = child.GetPreviousFreeElementInContainer(element, ref found);

				if(found)
				{
					return childPrevElement;
				}
			}
		}

		return null;
	}

	#endregion

	#region Template Creation
	/// <summary>
	/// Records the pair in context before copying state and children, so outer elements are mapped
	/// before inner ones. The sub-element list is replaced with an empty one of the template's
	/// kind: a StrictArrayList keeps its element type and uniqueness flag, and anything else
	/// becomes an ArrayList sized to the template's count.
	/// </summary>
	virtual public void InitializeFromTemplate(DiagramElement templateModelElement, ElementMapper context)
	{
		context.Associate(templateModelElement, this);
		templateModelElement.Save (this);

		if(templateModelElement.SupportsSubElements)
		{
			StrictArrayList templateSubElements = templateModelElement._subElements as StrictArrayList;
			StrictArrayList newElements  = null;

			if(templateSubElements != null)
			{
				newElements = new StrictArrayList(templateSubElements.ElementType, templateSubElements.Count);
				newElements.IsUniqueElements = templateSubElements.IsUniqueElements;
				_subElements = newElements;
			}
			else
			{
				_subElements = new ArrayList(templateModelElement.SubElementCount);
			}

			foreach(DiagramElement templateChildElement in templateModelElement.SubElements)
			{
				DiagramElement childInstance = (DiagramElement)templateChildElement.CreateInstance();
				// Parent is set before the child initializes, so the child's own setup already
				// sees this element as its parent.
				childInstance.Parent = this;
				childInstance.InitializeFromTemplate(templateChildElement, context);
				AddElement(childInstance);
			}
		}
	}
	#endregion

	#region Incremental build support hooks

	/// <summary>
	/// Only gathers from the children; this element adds nothing itself, and GetLinkedDiagrams
	/// below follows the same pattern.
	/// </summary>
	virtual public void GetLinkedClassifiers(ArrayList list)
	{
		if(SupportsSubElements)
		{
			foreach(DiagramElement childElement in SubElements)
			{
				childElement.GetLinkedClassifiers(list);
			}
		}
	}

	virtual public void GetLinkedDiagrams(ArrayList diagramInfo)
	{
		if(SupportsSubElements)
		{
			foreach(DiagramElement childElement in SubElements)
			{
				childElement.GetLinkedDiagrams (diagramInfo);
			}
		}
	}

	#endregion

	#region Protected Methods

	/// <summary>
	/// Counterpart of CollectUnselectedElements for flow children: a flow child in roots is added
	/// through AddElement unless some entry of roots contains it, and every other child is searched
	/// further.
	/// </summary>
	protected internal void CollectUnselectedElementsToSelection(ArrayList roots, SequenceElementList selection)
	{
		if(SupportsSubElements)
		{
			foreach(DiagramElement child in SubElements)
			{
				if(!child.IsFlowElement || !roots.Contains(child))
				{
					child.CollectUnselectedElementsToSelection(roots, selection);
				}
				else
				{
					bool foundInChild = false;

					foreach(Element2 modelObject in roots)
					{
						if(modelObject.Contains(child))
						{
							foundInChild = true;
							break;
						}
					}

					if(!foundInChild)
					{
						selection.AddElement(child);
					}
				}
			}
		}
	}

	#endregion

	#region Properties

	/// <summary>
	/// Adds this element's own slot to GetInsertionPositions when IsInsertionPositionElement holds.
	/// </summary>
	virtual public int TotalInsertionPositions
	{
		get
		{
			if(IsInsertionPositionElement)
			{
				return GetInsertionPositions() + 1;
			}

			return GetInsertionPositions() + 0;
		}
	}

	/// <summary>
	/// Casting Diagram throws InvalidCastException when it is not an EditContext.
	/// </summary>
	public EditContext OwningSheet
	{
		get{return (EditContext)Diagram;}
		set{Diagram = value;}
	}

	#region Dalriza
	virtual public bool IsHeaderElement
	{
		get{return false;}
	}

	virtual public bool IsBodyElement
	{
		get{return false;}
	}

	virtual public bool IsInsertionPositionElement
	{
		get{return true;}
	}

	virtual public bool IsFlowElement
	{
		get{return true;}
	}

	virtual public bool IsFreeElement
	{
		// The opposite of IsFlowElement unless a subclass overrides it.
		get{return !IsFlowElement;}
	}


	virtual public ZLayer Layer
	{
		get
		{
			return elementLayer;
		}

		set
		{
			elementLayer = value;
			SetDirty(ModelUpdateEventType.StructuralChange);
		}
	}




	public override string Label
	{
		get
		{
			// Combines ElementTypeName and the base label through the ElementTypeLabel format
			// resource.
			return string.Format(SequenceEditorResources.ElementTypeLabel,ElementTypeName, base.Label);
		}
	}

	public ModelNode OwningDocument
	{
		get{return Diagram.GetOwner();}
	}

	/// <summary>
	/// Empty when the diagram has no owner; Location below follows the same rule.
	/// </summary>
	virtual public string OwnerName
	{
		get
		{
			ModelNode owner = OwningDocument;
			if(owner == null)
			{return string.Empty;}

			return owner.Name;
		}
	}

	virtual public string Location
	{
		get
		{
			ModelNode owner = OwningDocument;
			if(owner == null)
			{return string.Empty;}

			return owner.Location;
		}
	}

	virtual public string ElementName
	{
		get{return string.Empty;}
	}
	#endregion
	#endregion
}
