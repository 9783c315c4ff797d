using System;
using System.Collections;
using Dalriza.SDB.Sequence;
using Dalriza.SDB;
using Dalriza.SDB.Diagram;
using Dalriza.SDB;

/// <summary>
/// A sequence diagram: its header (the lifelines, left to right) and its body (the ordered
/// elements that run between them), with its title, description and display settings.
/// Edit pages and commands work on it.
/// </summary>
public partial class EditContext : DocumentInfoBase
{
	private SequenceHeader m_header;
	private SequenceBody m_body;
	private string m_title = string.Empty;
	private string m_description = string.Empty;
	private bool m_showTitle = true;
	private bool m_showDescription = true;
	private NoteDisplayLevel m_noteLevel = NoteDisplayLevel.Detailed;
	private bool m_showDocumentationTips;
	private ContentLayout m_titleLayout = CreateTitleLayout();

	private static ContentLayout CreateTitleLayout()
	{
		ContentLayout layout = new ContentLayout();
		layout.TextFormat.Bold = System.Windows.Forms.CheckState.Checked;
		layout.HorizontalAlignment = HAlign.Center;
		return layout;
	}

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

	/// <summary>
	/// Whether the title is the diagram's own (else the first title node of the model).
	/// </summary>
	public bool TitleInLayout()
	{
		return m_title.Length > 0;
	}

	/// <summary>
	/// The node whose name stands for the diagram's title: the diagram's node.
	/// </summary>
	public ModelNode GetFirstTitle()
	{
		return GetOwner();
	}

	/// <summary>
	/// The format of the title and description.
	/// </summary>
	public ContentLayout TitleLayout
	{
		get {return m_titleLayout;}
	}

	/// <summary>
	/// Gives a title's format the diagram's title settings.
	/// </summary>
	public void ApplyTitleLayout(ContentLayout layout)
	{
		layout.TextFormat.SetSettings(m_titleLayout.TextFormat);
		layout.HorizontalAlignment = m_titleLayout.HorizontalAlignment;
		layout.AutoWidth = m_titleLayout.AutoWidth;
		layout.MaxWidth = m_titleLayout.MaxWidth;
	}

	/// <summary>
	/// Gives a description's format the diagram's settings.
	/// </summary>
	public void SetProperties(ContentLayout layout)
	{
		ApplyTitleLayout(layout);
		layout.TextFormat.Bold = System.Windows.Forms.CheckState.Unchecked;
	}

	/// <summary>
	/// Whether the description is shown.
	/// </summary>
	public bool IsVisible
	{
		get {return ShouldDisplayDescription();}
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
	/// Puts an element into the diagram: a header element at a place of the header, a body
	/// element at an insertion position of the body; with record, an undoable insertion.
	/// </summary>
	public void InsertElement(DiagramElement element, int location, bool record)
	{
		if (element is ElementData)
		{
			Element2 header = m_header;
			int index = Math.Max(0, Math.Min(location < 0 ? m_header.SubElementCount : location, m_header.SubElementCount));
			m_header.OModelElements.Insert(index, element);
			element.Parent = header;
			SetDirty(ModelUpdateEventType.StructuralChange);
			if (record)
				AddCommandAction(new LifelineInsertCommand(GetOwner(), (ElementData)element, index, string.Empty), true);
			return;
		}
		if (location < 0)
			location = m_body.GetInsertionPositions();
		if (record)
		{
			SequenceElementList list = new SequenceElementList(this);
			list.AddElement(element);
			AddCommandAction(new InsertCommand(this, GetOwner(), list, new DropTarget(location, InsertionPositionArea.Body), 10, string.Empty), true);
		}
		m_body.InsertElementAtLocation(location, element);
	}

	/// <summary>
	/// Puts an element in the place of another (an edit that changes the element's kind); with record, undoably.
	/// </summary>
	public void ReplaceElement(DiagramElement oldElement, DiagramElement newElement, bool record)
	{
		DiagramElement container = oldElement.IsHeaderElement ? (DiagramElement)m_header : m_body;
		if (container.ReplaceElement(oldElement, newElement) && record)
			AddCommandAction(new ElementReplaceCommand(container, oldElement, newElement, string.Empty), true);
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
	/// The classifiers the diagram's lifelines may be instances of.
	/// </summary>
	public ArrayList GetDiagramSystemElements()
	{
		IClassifierRepository repository = GetClassifierManager();
		return repository == null ? new ArrayList() : repository.GetClassifierList();
	}

	/// <summary>
	/// The classifier with the id, or null.
	/// </summary>
	public IClassifier GetLinkedSystemElement(Guid id)
	{
		return ModelNode.FindById(id) as IClassifier;
	}

	/// <summary>
	/// Where the diagram's classifiers are kept: its model.
	/// </summary>
	public IClassifierRepository GetClassifierManager()
	{
		ModelNode owner = GetOwner();
		return owner == null ? null : owner.Model;
	}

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
