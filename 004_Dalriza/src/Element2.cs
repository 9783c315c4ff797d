using System;
using System.Collections;
using Dalriza.SDB;
using Dalriza.SDB.Sequence;

/// <summary>
/// Base of every diagram model element: its place in the element tree (Parent, SubElements),
/// the diagram that holds it, its id, text and appearance, dirty notification, and the
/// Save/Restore pair that copies its state onto another element of its kind.
/// </summary>
public abstract partial class Element2 : IDirtyable
{
	protected ArrayList _subElements = null;
	private Element2 m_parent;
	private DocumentInfoBase m_diagram;
	private Guid m_elementId = Guid.NewGuid();
	private string m_text = string.Empty;
	private AppearanceSettings m_appearance;
	private string m_documentation = string.Empty;
	private bool m_enabled = true;

	#region Element tree
	/// <summary>
	/// The child elements in order; empty for an element that holds none.
	/// </summary>
	public virtual ArrayList SubElements
	{
		get
		{
			if (_subElements == null)
				return ArrayList.ReadOnly(new ArrayList());
			return _subElements;
		}
	}

	/// <summary>
	/// The list that holds the child elements (set by containers such as SequenceBody).
	/// </summary>
	public ArrayList OModelElements
	{
		get
		{
			if (_subElements == null)
				_subElements = new ArrayList();
			return _subElements;
		}
		set {_subElements = value;}
	}

	public virtual bool SupportsSubElements
	{
		get {return _subElements != null;}
	}

	public int SubElementCount
	{
		get {return _subElements == null ? 0 : _subElements.Count;}
	}

	public virtual Element2 Parent
	{
		get {return m_parent;}
		set {m_parent = value;}
	}

	public Element2 OwningElement
	{
		get {return m_parent;}
	}

	public virtual void AddElement(Element2 element)
	{
		OModelElements.Add(element);
		element.Parent = this;
		SetDirty(ModelUpdateEventType.StructuralChange);
	}

	public virtual void RemoveElement(Element2 element)
	{
		if (_subElements != null && _subElements.Contains(element))
		{
			_subElements.Remove(element);
			if (element.Parent == this)
				element.Parent = null;
			SetDirty(ModelUpdateEventType.StructuralChange);
		}
	}

	/// <summary>
	/// True when the element is this element's child or a child's descendant.
	/// </summary>
	public bool Contains(Element2 element)
	{
		if (_subElements == null)
			return false;
		foreach (Element2 child in _subElements)
		{
			if (child == element || child.Contains(element))
				return true;
		}
		return false;
	}
	#endregion

	#region Diagram
	/// <summary>
	/// The diagram the element belongs to: its own, or its parent's.
	/// </summary>
	public DocumentInfoBase Diagram
	{
		get
		{
			if (m_diagram != null)
				return m_diagram;
			return m_parent != null ? m_parent.Diagram : null;
		}
		set {m_diagram = value;}
	}

	public virtual void SetDirty(ModelUpdateEventType eventType)
	{
		DocumentInfoBase diagram = Diagram;
		if (diagram != null)
			diagram.SetDirty(eventType);
	}
	#endregion

	#region Identity and content
	public Guid ElementId
	{
		get {return m_elementId;}
	}

	public void SetElementId(Guid id)
	{
		m_elementId = id;
	}

	public virtual string Text
	{
		get {return m_text;}
		set
		{
			string text = value == null ? string.Empty : value;
			if (text != m_text)
			{
				m_text = text;
				SetDirty(ModelUpdateEventType.ContentChange);
			}
		}
	}

	public virtual string Label
	{
		get {return m_text;}
	}

	public virtual string SerializationTypeString
	{
		get {return GetType().Name;}
	}

	public override string ToString()
	{
		return Label;
	}

	/// <summary>
	/// The name the element shows (empty for one without a name).
	/// </summary>
	public virtual string GetElementName()
	{
		return m_text;
	}

	/// <summary>
	/// The sequence diagram the element belongs to, or null.
	/// </summary>
	public EditContext SequenceDiagram
	{
		get {return Diagram as EditContext;}
	}

	/// <summary>
	/// Whether the element takes part in the diagram (a disabled one is not shown).
	/// </summary>
	public bool IsEnabled
	{
		get {return m_enabled;}
		set
		{
			if (value != m_enabled)
			{
				m_enabled = value;
				SetDirty(ModelUpdateEventType.StructuralChange);
			}
		}
	}

	public bool IsVisible
	{
		get {return m_enabled;}
	}
	#endregion

	#region Documentation
	public virtual string Documentation
	{
		get {return m_documentation;}
		set
		{
			string text = value == null ? string.Empty : value;
			if (text != m_documentation)
			{
				m_documentation = text;
				SetDirty(ModelUpdateEventType.ContentChange);
			}
		}
	}

	public bool HasDocumentation
	{
		get {return m_documentation.Length > 0;}
	}

	public bool IsDocumentationEmpty
	{
		get {return m_documentation.Trim().Length == 0;}
	}

	/// <summary>
	/// Whether the diagram's views show an element's documentation in a tip.
	/// </summary>
	public bool DisplayElementDocumentationDataTips
	{
		get
		{
			EditContext diagram = SequenceDiagram;
			return diagram != null && diagram.ShowDocumentationTips;
		}
	}

	/// <summary>
	/// Tells the diagram that the pointer entered, left or clicked a link the element's view
	/// shows.
	/// </summary>
	public void LinkStatusChanged(DiagramElementUI elementUI, Dalriza.SDB.Diagram.DiagramLinkAction action)
	{
		EditContext diagram = SequenceDiagram;
		if (diagram != null)
			diagram.OnLinkStatusChanged(this, action);
	}
	#endregion

	#region Appearance
	public AppearanceSettings Appearance
	{
		get
		{
			if (m_appearance == null)
				m_appearance = CreateAppearance();
			return m_appearance;
		}
		set
		{
			m_appearance = value;
			SetDirty(ModelUpdateEventType.ContentChange);
		}
	}

	public bool HasAppearance
	{
		get {return m_appearance != null;}
	}

	protected virtual AppearanceSettings CreateAppearance()
	{
		return new AppearanceValues();
	}
	#endregion

	#region Copying
	public virtual Element2 CreateInstance()
	{
		return (Element2)Activator.CreateInstance(GetType());
	}

	/// <summary>
	/// Copies this element's state onto another element (its text and appearance here; each
	/// subclass adds its own).
	/// </summary>
	public virtual void Save(Element2 other)
	{
		other.m_text = m_text;
		other.m_documentation = m_documentation;
		other.m_enabled = m_enabled;
		if (m_appearance != null)
			other.m_appearance = m_appearance.Clone();
	}

	/// <summary>
	/// Takes over the state of another element.
	/// </summary>
	public virtual void Restore(Element2 other)
	{
		m_text = other.m_text;
		m_documentation = other.m_documentation;
		m_enabled = other.m_enabled;
		m_appearance = other.m_appearance == null ? null : other.m_appearance.Clone();
	}

	/// <summary>
	/// A new element of this kind holding this element's state (an undo snapshot).
	/// </summary>
	public Element2 SaveContents()
	{
		Element2 copy = CreateInstance();
		Save(copy);
		return copy;
	}

	/// <summary>
	/// Looks up the elements this one refers to by id, after loading.
	/// </summary>
	public virtual void ResolveDependencies()
	{
		if (_subElements != null)
		{
			foreach (Element2 child in _subElements)
				child.ResolveDependencies();
		}
	}
	#endregion
}
