using System;
using System.Collections;
using Dalriza.SDB;
using Dalriza.SDB.Sequence;

/// <summary>
/// Base of the elements in a diagram's body (SequenceBody): actions, messages, blocks, notes,
/// timers. They stand in order; each may refer to header elements (ElementData).
/// </summary>
public abstract class ElementBase : DiagramElement
{
	public static readonly Colour TimerSymbolWidthScale = Colour.Create(0.125, Colour.INCH);
	public static readonly Colour TimerSymbolHeightScale = Colour.Create(0.125, Colour.INCH);

	/// <summary>
	/// The appearance of a body element.
	/// </summary>
	[Serializable]
	public class Appearance2 : AppearanceValues
	{
		public override AppearanceSettings Clone()
		{
			Appearance2 copy = new Appearance2();
			copy.CopyFrom(this);
			return copy;
		}
	}

	protected override AppearanceSettings CreateAppearance()
	{
		return new Appearance2();
	}

	public override bool IsBodyElement
	{
		get {return true;}
	}

	public override string ElementTypeName
	{
		get {return GetType().Name;}
	}

	#region Place and name
	private string m_name = string.Empty;
	private ElementData m_source;
	private ElementData m_destination;
	private bool m_captionVisible = true;

	/// <summary>
	/// The element's name (a message's, an action's, a timer's...).
	/// </summary>
	public virtual string Name
	{
		get {return m_name;}
		set
		{
			string name = value == null ? string.Empty : value;
			if (name != m_name)
			{
				m_name = name;
				SetDirty(ModelUpdateEventType.ContentChange);
			}
		}
	}

	/// <summary>
	/// The lifeline the element stands on or starts at.
	/// </summary>
	public ElementData Source
	{
		get {return m_source;}
		set
		{
			if (value != m_source)
			{
				m_source = value;
				SetDirty(ModelUpdateEventType.StructuralChange);
			}
		}
	}

	/// <summary>
	/// The lifeline the element goes to, for one that runs between two.
	/// </summary>
	public ElementData Destination
	{
		get {return m_destination;}
		set
		{
			if (value != m_destination)
			{
				m_destination = value;
				SetDirty(ModelUpdateEventType.StructuralChange);
			}
		}
	}

	/// <summary>
	/// Whether the element's caption may be shown.
	/// </summary>
	public bool CaptionCanBeVisible
	{
		get {return m_captionVisible;}
		set
		{
			if (value != m_captionVisible)
			{
				m_captionVisible = value;
				SetDirty(ModelUpdateEventType.ContentChange);
			}
		}
	}

	public override string ElementName
	{
		get {return m_name;}
	}

	public override void Save(Element2 other)
	{
		base.Save(other);
		ElementBase element = other as ElementBase;
		if (element != null)
		{
			element.m_name = m_name;
			element.m_source = m_source;
			element.m_destination = m_destination;
			element.m_captionVisible = m_captionVisible;
		}
	}

	public override void Restore(Element2 other)
	{
		base.Restore(other);
		ElementBase element = other as ElementBase;
		if (element != null)
		{
			m_name = element.m_name;
			m_source = element.m_source;
			m_destination = element.m_destination;
			m_captionVisible = element.m_captionVisible;
		}
	}

	/// <summary>
	/// A copy refers to the copies of the lifelines copied with it (or the same ones).
	/// </summary>
	public override void InitializeFromTemplate(DiagramElement template, ElementMapper context)
	{
		base.InitializeFromTemplate(template, context);
		ElementBase element = template as ElementBase;
		if (element != null)
		{
			if (element.m_source != null)
				m_source = context.GetMatchingElement(element.m_source) as ElementData;
			if (element.m_destination != null)
				m_destination = context.GetMatchingElement(element.m_destination) as ElementData;
		}
	}
	#endregion

	/// <summary>
	/// An element follows a lifeline it refers to into the one of another kind that replaces it.
	/// </summary>
	public override void ElementReplaced(DiagramElement oldElement, DiagramElement newElement)
	{
		base.ElementReplaced(oldElement, newElement);
		if (m_source == oldElement)
			m_source = newElement as ElementData;
		if (m_destination == oldElement)
			m_destination = newElement as ElementData;
	}

	public virtual ElementLayout Layout
	{
		get {return ElementLayout.Flow;}
	}

	public override bool IsFlowElement
	{
		get {return Layout == ElementLayout.Flow;}
	}

	/// <summary>
	/// An element is complete when every header element it refers to is in its diagram.
	/// </summary>
	public virtual bool IsComplete
	{
		get {return true;}
	}

	/// <summary>
	/// True when the element refers to the header element.
	/// </summary>
	public virtual bool IsRelated(ElementData data)
	{
		return data != null && (data == m_source || data == m_destination);
	}

	/// <summary>
	/// Adds the elements that must go when the header element goes (beyond this one).
	/// </summary>
	public virtual void GetRelatedElements(ElementData data, ArrayList related)
	{
		if (SupportsSubElements)
		{
			foreach (ElementBase child in SubElements)
			{
				child.GetRelatedElements(data, related);
				if (child.IsRelated(data) && !related.Contains(child))
					related.Add(child);
			}
		}
	}

	public virtual void InitializeClassifier(IClassifier classifier, ElementData data)
	{
	}

	/// <summary>
	/// Binds an element pasted from another diagram to this body.
	/// </summary>
	public virtual void InitializeForModel(SequenceBody body)
	{
		Parent = body;
	}

	#region Appearance
	public virtual string AppearanceKey
	{
		get {return GetType().Name;}
	}

	public IAppearanceResolver AppearanceResolver
	{
		get
		{
			DocumentInfoBase diagram = Diagram;
			return diagram == null ? null : diagram.AppearanceResolver;
		}
	}

	/// <summary>
	/// Fills in the appearance settings this element leaves to the diagram's styles.
	/// </summary>
	protected virtual void ResolveAppearance(AppearanceValues values)
	{
		if (AppearanceResolver != null && AppearanceKey != null)
			AppearanceResolver.ResolveAppearance(AppearanceKey, values);
	}

	/// <summary>
	/// The element's own appearance completed with the diagram's styles.
	/// </summary>
	public Appearance2 GetResolvedAppearance()
	{
		Appearance2 values = CreateAppearance() as Appearance2;
		if (values == null)
			values = new Appearance2();
		if (HasAppearance)
			values.CopyFrom((AppearanceValues)Appearance);
		ResolveAppearance(values);
		return values;
	}
	#endregion
}
