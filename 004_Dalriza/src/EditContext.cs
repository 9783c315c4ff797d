using System;
using System.Collections;
using Dalriza.SDB;
using Dalriza.SDB.Diagram;

/// <summary>
/// A sequence diagram: its header (the lifelines, left to right) and its body (the ordered
/// elements that run between them), with its title, description and display settings.
/// Edit pages and commands work on it.
/// </summary>
public class EditContext : DocumentInfoBase
{
	private SequenceHeader m_header;
	private SequenceBody m_body;
	private string m_title = string.Empty;
	private string m_description = string.Empty;
	private bool m_showTitle = true;
	private bool m_showDescription = true;
	private NoteDisplayLevel m_noteLevel = NoteDisplayLevel.Detailed;
	private bool m_showDocumentationTips;

	public EditContext(ModelNode owner) : base(owner)
	{
		m_header = new SequenceHeader();
		m_header.Diagram = this;
		m_body = new SequenceBody();
		m_body.Diagram = this;
	}

	public SequenceHeader Header
	{
		get {return m_header;}
	}

	public SequenceBody Body
	{
		get {return m_body;}
	}

	/// <summary>
	/// The diagram itself (edit pages reach it through their context).
	/// </summary>
	public EditContext Diagram
	{
		get {return this;}
	}

	public string Title
	{
		get {return m_title;}
		set
		{
			m_title = value == null ? string.Empty : value;
			SetDirty(ModelUpdateEventType.ContentChange);
		}
	}

	public string Description
	{
		get {return m_description;}
		set
		{
			m_description = value == null ? string.Empty : value;
			SetDirty(ModelUpdateEventType.ContentChange);
		}
	}

	public bool ShowTitle
	{
		get {return m_showTitle;}
		set {m_showTitle = value; SetDirty(ModelUpdateEventType.ContentChange);}
	}

	public bool ShowDescription
	{
		get {return m_showDescription;}
		set {m_showDescription = value; SetDirty(ModelUpdateEventType.ContentChange);}
	}

	public bool ShouldDisplayTitle()
	{
		return m_showTitle && (m_title.Length > 0 || GetName().Length > 0);
	}

	public bool ShouldDisplayDescription()
	{
		return m_showDescription && m_description.Length > 0;
	}

	/// <summary>
	/// Whether the views show an element's documentation in a tip.
	/// </summary>
	public bool ShowDocumentationTips
	{
		get {return m_showDocumentationTips;}
		set {m_showDocumentationTips = value;}
	}

	/// <summary>
	/// The pointer entered, left or clicked a link of an element.
	/// </summary>
	public event ElementEventHandler LinkStatus;

	public void OnLinkStatusChanged(Element2 element, DiagramLinkAction action)
	{
		if (LinkStatus != null)
			LinkStatus(this, new DiagramLinkEventArgs(action, element.ElementId));
	}

	public NoteDisplayLevel NoteLevel
	{
		get {return m_noteLevel;}
		set {m_noteLevel = value; SetDirty(ModelUpdateEventType.ContentChange);}
	}

	#region Elements
	/// <summary>
	/// Adds a lifeline at the right of the header.
	/// </summary>
	public void AddHeaderElement(ElementData element)
	{
		m_header.AddElement(element);
	}

	/// <summary>
	/// Adds an element at the end of the body.
	/// </summary>
	public void AddBodyElement(ElementBase element)
	{
		m_body.InsertElementAtLocation(m_body.GetInsertionPositions(), element);
	}

	/// <summary>
	/// The header element whose name or label is the text, or null.
	/// </summary>
	public ElementData FindElementData(string name)
	{
		if (name == null)
			return null;
		foreach (ElementData element in m_header.SubElements)
		{
			if (element.ElementName == name || element.Label == name)
				return element;
		}
		return null;
	}

	public ElementData FindHeaderElement(string name)
	{
		return FindElementData(name);
	}

	public DiagramElement FindElement(Guid id)
	{
		DiagramElement found = FindElement(m_header, id);
		return found != null ? found : FindElement(m_body, id);
	}

	private static DiagramElement FindElement(DiagramElement root, Guid id)
	{
		if (root.ElementId == id)
			return root;
		foreach (DiagramElement child in root.SubElements)
		{
			DiagramElement found = FindElement(child, id);
			if (found != null)
				return found;
		}
		return null;
	}
	#endregion

	/// <summary>
	/// Records an action done on the diagram in the model's undo history.
	/// </summary>
	public void AddCommandAction(ActionBase action, bool modified)
	{
		ModelNode owner = GetOwner();
		if (owner != null)
			owner.AddCommandAction(action, modified);
		if (modified)
			IsModified = true;
	}
}
