/*
 * Body of a sequence diagram: an ordered list of unique elements plus display settings for actors,
 * footers, lifelines, borders and numbering. Block helpers walk that list to pair a block's start
 * with its end or divider, counting nested blocks of the same source. Pasting builds a
 * SequenceElementList from the chosen elements, optionally clones them and records an undoable
 * insert, then inserts them at a position. Deleting related elements can likewise produce undo
 * commands, and the setters mark the body dirty only on real changes.
 */
using System;
using System.Collections;
using Dalriza;
using Dalriza.SDB;
using Dalriza.SDB.Sequence;

/// <summary>
/// Body of a sequence diagram holding the ordered diagram elements.
/// </summary>
[ElementKind(28)]
public partial class SequenceBody : DiagramElement
{
	private Colour m_actor_color;
	private Colour m_footer_color;
	private Colour m_lifeline_color;
	private bool m_show_lifelines;
	private bool m_show_footers;
	private bool m_auto_numbering;
	private Colour m_border_color;

	private static readonly Colour DEFAULT_ACTOR_COLOR = new Colour();
	private static readonly Colour DEFAULT_FOOTER_COLOR = new Colour();
	private static readonly Colour DEFAULT_LIFELINE_COLOR = new Colour();
	private static readonly Colour DEFAULT_BORDER_COLOR = new Colour();
	private const bool DEFAULT_SHOW_LIFELINES = true;
	private const bool DEFAULT_SHOW_FOOTERS = true;
	private const bool DEFAULT_AUTO_NUMBERING = false;

	public SequenceBody()
	{
		m_actor_color = DEFAULT_ACTOR_COLOR;
		m_footer_color = DEFAULT_FOOTER_COLOR;
		m_lifeline_color = DEFAULT_LIFELINE_COLOR;
		m_show_lifelines = DEFAULT_SHOW_LIFELINES;
		m_show_footers = DEFAULT_SHOW_FOOTERS;
		m_auto_numbering = DEFAULT_AUTO_NUMBERING;
		m_border_color = DEFAULT_BORDER_COLOR;

		// Elements must be ElementBase and may appear only once; 20 is only the starting capacity.
		StrictArrayList elements = new StrictArrayList(typeof(ElementBase), 20);
		elements.IsUniqueElements = true;
	
		OModelElements = elements;
	}

	public override void InitializeFromTemplate(DiagramElement dm, ElementMapper mgr)
	{
		base.InitializeFromTemplate (dm, mgr);
	}

	public override void Save(Element2 serializer)
	{
		base.Save(serializer);

		// Serialize ME as well as my subclasses
		SequenceBody bd = serializer as SequenceBody;
	
		if (bd != null)
		{
			bd.FooterColor = this.FooterColor;
			bd.LifelineColor = this.LifelineColor;
			bd.BorderColor = this.BorderColor;
			bd.AutoNumbering = this.AutoNumbering;
			bd.ActorColor = this.ActorColor;
			bd.ShowLifelines = this.ShowLifelines;
			bd.ShowFooters = this.ShowFooters;
		}
	}

	public override void Restore(Element2 serializer)
	{
		base.Restore (serializer);
	
		// Deserialize ME as well as my subclasses
		SequenceBody bd = serializer as SequenceBody;
		if (bd != null)
		{
			FooterColor = bd.FooterColor;
			LifelineColor = bd.LifelineColor;
			BorderColor = bd.BorderColor;
			AutoNumbering = bd.AutoNumbering;
			ActorColor = bd.ActorColor;
			ShowLifelines = bd.ShowLifelines;
			ShowFooters = bd.ShowFooters;
			// The setters mark the body dirty only when a value differs, so this call makes sure a
			// content change is signalled even when the restored values equal the current ones.
			SetDirty (ModelUpdateEventType.ContentChange);
		}
	}

	public string IndexToText(int index)
	{
		return index.ToString();
	}

	public override string ElementTypeName
	{
		get {return ResourceLookup.ComposeKey(StringDecoder.DecodeString(""), StringDecoder.DecodeString("\u00185>#"));}
	}

	public override string SerializationTypeString
	{
		get {return StringDecoder.DecodeString("\t?+/?49?\u00185>#");}	
	}

	public ElementData FindByLabel(string name)
	{
		return OwningDocument.FindByLabel (name);
	}


	// ===========================================================================
	// Diagram elements manipulation methods
	// ===========================================================================

	public ElementBase FindEndpointAfter(BlockStart bracket)
	{
		int location = 0;
		// The loop steps just past the bracket. If the bracket is not in the list or is the last
		// element, location ends at Count and the method returns null.
		for (location = 0; location < OModelElements.Count; location++)
		{
			if (OModelElements[location] == bracket)
			{
				location++;
				break;
			}
		}

		if (location < OModelElements.Count)
		{
			int nested_level = 0;
			// Only elements that share the bracket's block source count. Nested begins raise the
			// level and ends lower it, while a divider above level zero is ignored. An end or
			// divider at level zero is the answer: for bracket, begin, end, end, the second end is
			// returned.
			for (; location < OModelElements.Count; location++)
			{
				IBlockSourceProvider e_x = OModelElements[location] as IBlockSourceProvider;
				if (e_x != null && e_x.BlockSource == bracket.BlockSource)
				{
					if (e_x is BlockEnd)
					{
						if (nested_level == 0)
							return (ElementBase)e_x;
						else
							nested_level--;
					}
					else if (e_x is IBlockTerminator)
					{
						if (nested_level == 0)
							return (ElementBase)e_x;
					}
					else if (e_x is BlockBegin)
						nested_level++;
				}
			}
		}

		return null;
	}

	public BlockStart FindStartBefore(IBlockSourceProvider diag_elem)
	{
		// The search starts one step before the element. An element at index 0, or one absent from
		// the list (location left at Count), gives null.
		int location = 0;
		for (location = 0; location < OModelElements.Count; location++)
		{
			if (OModelElements[location] == diag_elem)
			{
				location--;
				break;
			}
		}

		if (location >= 0 && location < OModelElements.Count)
		{
			int nested_level = 0;

			for (; location >= 0; location--)
			{
				IBlockSourceProvider e_x = OModelElements[location] as IBlockSourceProvider;
				if (e_x != null && diag_elem.BlockSource == e_x.BlockSource)
				{
					// Scanning backward, an end of the same source opens a nested level. A begin
					// that is not a divider closes one or, at level zero, is the start, and
					// dividers are passed over.
					if (e_x is BlockEnd)
						nested_level ++;
					else
					if (!(e_x is IBlockTerminator) && e_x is BlockBegin)
					{
						if (nested_level == 0)
							return (BlockStart)e_x;
						else
							nested_level--;
					}
				}
			}
		}

		return null;		
	}

	/// <summary>
	/// Puts a block's end or divider on the lifeline of the innermost block still open before it, the one it
	/// then closes or divides; with no block open before it, it keeps its lifeline.
	/// </summary>
	public void JoinInnermostBlock(ElementBase element)
	{
		ElementData source = element.Source;
		// Starting from the nearest, each earlier block start that is not a divider is tried. The
		// element borrows that block's source and keeps it only if FindStartBefore then pairs the
		// element with that very block. An element not in the list (IndexOf gives -1) tries
		// nothing.
		for (int location = OModelElements.IndexOf(element) - 1; location >= 0; location--)
		{
			BlockStart block = OModelElements[location] as BlockStart;
			if (block == null || block is IBlockTerminator)
				continue;
			element.Source = block.Source;
			if (FindStartBefore((IBlockSourceProvider)element) == block)
				return;
		}
		// No block matched, so the original source is put back.
		element.Source = source;
	}

	public void PasteElements(int location, Element2 target, ArrayList elements, bool cloneElements, bool recordHistory)
	{
		SequenceElementList ec = null;
		// Without cloning the collection is left unexpanded. With cloning it is expanded and its
		// elements are copied through a fresh mapper before insertion.
		if (!cloneElements)
			ec = CreateSelectionCopy(elements);
		else
			ec = CreateSelectionCut(elements);

		if (cloneElements)
		{
			ElementMapper mapper = new ElementMapper(true);
			ec.CopyElements(mapper);
		}

		if (recordHistory)
		{
			// The insert command is recorded before the elements are inserted, at the requested
			// location in the body area.
			InsertCommand cmd = new InsertCommand(ec.Parent, base.OwningDocument, ec, new DropTarget(location, InsertionPositionArea.Body), 10, StringDecoder.DecodeString("\u001E(5*"));
			base.OwningDocument.AddCommandAction(cmd, true);
		}

		InsertBuffer(location, ec);
		SetDirty(ModelUpdateEventType.StructuralChange);
	}

	public void RemoveRelatedElements(ElementData data, ArrayList commands)
	{
		ArrayList related = new StrictArrayList(typeof(ElementBase));
		// Related elements are gathered first and deleted in a second pass, so the element list is
		// not changed while it is enumerated.
		foreach (ElementBase de in OModelElements)
		{
			de.GetRelatedElements(data, related);
			if (de.IsRelated(data))
				related.Add(de);
		}

		foreach (ElementBase de in related)
		{
			int location = 0;
			// The location is only needed for the undo command, so it is looked up only when
			// commands are collected.
			if (commands != null)
				location = GetElementLocation(de);

			bool deleted = false;
			object state = DeleteElement(de, ref deleted, true);
			// A command is recorded only for elements that were actually deleted, and it carries
			// the state DeleteElement returned.
			if (deleted && commands != null)
			{
				DeleteCommand cmd = new DeleteCommand(base.OwningDocument, de, location, state, 10, null);
				commands.Add(cmd);
			}
		}
	}

	public void InitializeClassifiers (IClassifier provd, ElementData c)
	{
		foreach (ElementBase de in SubElements)
		{
			de.InitializeClassifier (provd, c);
		}
	}

	protected SequenceElementList CreateSelectionCopy(ArrayList elements)
	{
		SequenceElementList ec = new SequenceElementList(base.OwningSheet);
		ec.SetElementType(SequenceDiagramElementType.Body);
		ec.SetExpanded(false);
		
		CollectUnselectedElementsToSelection(elements, ec);
		return ec;
	}

	protected SequenceElementList CreateSelectionCut(ArrayList elements)
	{
		SequenceElementList ec = new SequenceElementList(base.OwningSheet);
		ec.SetElementType(SequenceDiagramElementType.Body);
		ec.SetExpanded(true);
		
		CollectUnselectedElementsToSelection(elements, ec);
		return ec;
	}

	protected void InsertBuffer(int location, SequenceElementList ec)
	{
		// Elements from this same sheet are moved; elements from elsewhere are first initialized
		// for this body.
		if (ReferenceEquals(ec.Parent, base.OwningSheet))
		{
			if(ec.SelectInBucket)
			{
				foreach(ElementBase de in ec.Elements)
				{
					// Incomplete elements are not inserted but handed back to the list. The
					// location advances by each inserted element's insertion positions, which
					// keeps the elements in order.
					if(de.IsComplete)
					{
						InsertElementAtLocation(location,de);
						location += de.TotalInsertionPositions;
					}
					else
					{
						ec.IncompleteElement (de);
					}
				}
			}
			else
			{
				// Adjust for void elements
				location = AdjustPasteLocation (ec.Elements,location);

				// The location is adjusted before the elements leave their old places, and every
				// element is removed before any is reinserted.
				foreach(ElementBase de in ec.Elements)
				{
					RemoveElement(de);
				}

				foreach(ElementBase de in ec.Elements)
				{
					InsertElementAtLocation(location,de);
					location += de.TotalInsertionPositions;
				}

			}
		}
		else
		{
			foreach(ElementBase de in ec.Elements)
			{
				// Elements from another sheet are initialized for this body before their
				// completeness is checked.
				de.InitializeForModel (this);
				if(de.IsComplete)
				{
					InsertElementAtLocation(location,de);
					location += de.TotalInsertionPositions;
				}
				else
				{
					ec.IncompleteElement (de);
				}
			}
		}
	}

	protected int AdjustPasteLocation (ArrayList collection, int location)
	{
		// All the elements
		return this.AdjustPasteLocationForCutElements(collection, 0 , location);
	}
	public override int AdjustPasteLocationForCutElements(ArrayList elements, int head_cnt, int loc)
	{
		// The base receives the head count minus one, so AdjustPasteLocation, which passes 0,
		// hands it -1.
		return base.AdjustPasteLocationForCutElements(elements, head_cnt-1, loc);
	}

	public Colour ActorColor
	{
		get {return m_actor_color;}
		set 
		{
			if (Colour.AreDifferent(m_actor_color, value)) 
			{
				m_actor_color = value;
				SetDirty(ModelUpdateEventType.ContentChange);
			}
		}
	}

	public Colour FooterColor
	{
		get {return m_footer_color;}
		set 
		{
			if (Colour.AreDifferent(m_footer_color, value)) 
			{
				m_footer_color = value;
				SetDirty(ModelUpdateEventType.ContentChange);
			}
		}
	}

	public Colour LifelineColor
	{
		get {return m_lifeline_color;}
		set 
		{
			if (Colour.AreDifferent(value, m_lifeline_color)) 
			{
				m_lifeline_color = value;
				SetDirty(ModelUpdateEventType.ContentChange);
			}
		}
	}

	public bool ShowLifelines
	{
		get {return m_show_lifelines;}
		set 
		{
			if (m_show_lifelines != value) 
			{
				m_show_lifelines = value;
				SetDirty(ModelUpdateEventType.ContentChange);
			}
		}
	}

	public bool ShowFooters
	{
		get {return m_show_footers;}
		set 
		{
			if (m_show_footers != value) 
			{
				m_show_footers = value;
				SetDirty(ModelUpdateEventType.ContentChange);
			}
		}
	}

	public Colour BorderColor
	{
		get {return m_border_color;}
		set 
		{
			if (Colour.AreDifferent(value, m_border_color)) 
			{
				m_border_color = value;
				SetDirty(ModelUpdateEventType.ContentChange);
			}
		}
	}

	public bool AutoNumbering
	{
		get {return m_auto_numbering;}
		set 
		{
			if (m_auto_numbering != value) 
			{
				m_auto_numbering = value;
				SetDirty(ModelUpdateEventType.ContentChange);
			}
		}
	}

	public new SequenceHeader OwningDocument
	{
		get
		{
			// Returns the document's data tip provider, or null when the body has no document.
			if (base.OwningDocument != null)
				return base.OwningDocument.DataTipProvider;
			return null;
		}
	}
}
