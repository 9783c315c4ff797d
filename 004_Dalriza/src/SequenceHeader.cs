using System;
using System.Collections;
using Dalriza.SDB;
using Dalriza.SDB.Sequence;

/// <summary>
/// The header of a sequence diagram: its lifelines (ElementData) from left to right, the two
/// environment markers at its edges, and how the lifelines are spaced.
/// </summary>
public partial class SequenceHeader : DiagramElement
{
	public enum HeaderLayoutAlgorithm
	{
		EvenlySpaced,
		JustFit,
		FarAsPossible
	}

	public enum HeaderAlignment
	{
		Left,
		Center,
		Right
	}

	public static readonly Colour DefaultHeaderSpacing = Colour.Create(1.5, Colour.INCH);
	public static readonly Colour DefaultMinimumSpacing = Colour.Create(0.25, Colour.INCH);

	private HeaderLayoutAlgorithm m_layout = HeaderLayoutAlgorithm.EvenlySpaced;
	private HeaderAlignment m_alignment = HeaderAlignment.Left;
	private Colour m_headerSpacing = DefaultHeaderSpacing;
	private Colour m_minimumSpacing = DefaultMinimumSpacing;
	private EnvironmentElement m_startMarker;
	private EnvironmentElement m_endMarker;

	public SequenceHeader()
	{
		_subElements = new Dalriza.StrictArrayList(typeof(ElementData));
		m_startMarker = new EnvironmentElement(HeaderEnvironment.Left);
		m_startMarker.Parent = this;
		m_endMarker = new EnvironmentElement(HeaderEnvironment.Right);
		m_endMarker.Parent = this;
	}

	public override string ElementTypeName
	{
		get {return GetType().Name;}
	}

	/// <summary>
	/// The body's elements follow a lifeline replaced by one of another kind (and back, on undo).
	/// </summary>
	public override bool ReplaceElement(DiagramElement oldElement, DiagramElement newElement)
	{
		if (!base.ReplaceElement(oldElement, newElement))
			return false;
		if (SequenceDiagram != null)
			SequenceDiagram.Body.ElementReplaced(oldElement, newElement);
		SetDirty(ModelUpdateEventType.StructuralChange);
		return true;
	}

	public override bool IsInsertionPositionElement
	{
		get {return false;}
	}

	public override bool IsFlowElement
	{
		get {return false;}
	}

	public HeaderLayoutAlgorithm HeaderLayout
	{
		get {return m_layout;}
		set {m_layout = value; SetDirty(ModelUpdateEventType.ContentChange);}
	}

	public HeaderAlignment Alignment
	{
		get {return m_alignment;}
		set {m_alignment = value; SetDirty(ModelUpdateEventType.ContentChange);}
	}

	public Colour HeaderSpacing
	{
		get {return m_headerSpacing;}
		set {m_headerSpacing = value; SetDirty(ModelUpdateEventType.ContentChange);}
	}

	public Colour MinimumSpacing
	{
		get {return m_minimumSpacing;}
		set {m_minimumSpacing = value; SetDirty(ModelUpdateEventType.ContentChange);}
	}

	/// <summary>
	/// The marker at the left edge (messages from outside the diagram start there).
	/// </summary>
	public EnvironmentElement StartMarker
	{
		get {return m_startMarker;}
	}

	/// <summary>
	/// The marker at the right edge.
	/// </summary>
	public EnvironmentElement EndMarker
	{
		get {return m_endMarker;}
	}

	public ElementData FindByLabel(string label)
	{
		foreach (ElementData element in SubElements)
		{
			if (element.Label == label || element.ElementName == label)
				return element;
		}
		return null;
	}

	public override void Save(Element2 other)
	{
		base.Save(other);
		SequenceHeader header = other as SequenceHeader;
		if (header != null)
		{
			header.m_layout = m_layout;
			header.m_alignment = m_alignment;
			header.m_headerSpacing = m_headerSpacing;
			header.m_minimumSpacing = m_minimumSpacing;
		}
	}

	public override void Restore(Element2 other)
	{
		base.Restore(other);
		SequenceHeader header = other as SequenceHeader;
		if (header != null)
		{
			m_layout = header.m_layout;
			m_alignment = header.m_alignment;
			m_headerSpacing = header.m_headerSpacing;
			m_minimumSpacing = header.m_minimumSpacing;
			SetDirty(ModelUpdateEventType.ContentChange);
		}
	}
}
