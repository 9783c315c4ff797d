using System;
using System.Collections;
using Dalriza.SDB;
using Dalriza.SDB.Diagram;

/// <summary>
/// A node of the model tree: the model itself (DiagramModel), folders, containers, classifiers
/// and diagrams (ActionItem). A diagram node holds its diagram (Content); the members that reach
/// into a diagram answer for it and are empty on other nodes.
/// </summary>
public abstract partial class ModelNode
{
	private static Hashtable s_nodesById = new Hashtable();

	protected string aog = string.Empty;
	private ModelNode m_parent;
	private ModelNodeCollection m_children = new ModelNodeCollection();
	private Guid m_id;

	protected ModelNode()
	{
		SetId(Guid.NewGuid());
	}

	#region Identity
	public virtual string Name
	{
		get {return aog;}
		set
		{
			string name = value == null ? string.Empty : value;
			if (name != aog)
			{
				aog = name;
				SetDirty(ModelUpdateEventType.ContentChange);
			}
		}
	}

	public Guid Id
	{
		get {return m_id;}
	}

	public void SetId(Guid id)
	{
		lock (s_nodesById)
		{
			if (m_id != Guid.Empty && s_nodesById[m_id] is WeakReference && ((WeakReference)s_nodesById[m_id]).Target == this)
				s_nodesById.Remove(m_id);
			m_id = id;
			s_nodesById[id] = new WeakReference(this);
		}
	}

	/// <summary>
	/// The live node with the id, or null.
	/// </summary>
	public static ModelNode FindById(Guid id)
	{
		lock (s_nodesById)
		{
			WeakReference reference = s_nodesById[id] as WeakReference;
			return reference == null ? null : reference.Target as ModelNode;
		}
	}

	public abstract string SerializationTypeString {get;}

	/// <summary>
	/// The path of the node's parents, separated by "/".
	/// </summary>
	public virtual string Location
	{
		get
		{
			if (m_parent == null || m_parent.m_parent == null)
				return string.Empty;
			string parentLocation = m_parent.Location;
			return parentLocation.Length == 0 ? m_parent.Name : parentLocation + "/" + m_parent.Name;
		}
	}

	/// <summary>
	/// The text the node shows (its name).
	/// </summary>
	public virtual string GetText()
	{
		return Name;
	}

	public virtual string GetDisplayName()
	{
		return Name;
	}

	public void Rename(string name)
	{
		Name = name;
	}

	/// <summary>
	/// Takes over the content of another node of its kind (a new diagram made from an existing
	/// one); with headerOnly (the new item dialog's first choice), only its header.
	/// </summary>
	public virtual void InitializeFromTemplate(object template, bool headerOnly)
	{
	}

	/// <summary>
	/// Whether the node opens in a window of its own.
	/// </summary>
	public virtual bool CanOpen
	{
		get {return Content != null;}
	}

	/// <summary>
	/// The name of the node's kind.
	/// </summary>
	public virtual string ObjectType
	{
		get {return GetType().Name;}
	}

	public override string ToString()
	{
		return Name;
	}
	#endregion

	#region Tree
	public ModelNode ParentNode
	{
		get {return m_parent;}
	}

	public ModelNodeCollection ChildNodes
	{
		get {return m_children;}
	}

	public bool HasChildren
	{
		get {return m_children.Count > 0;}
	}

	/// <summary>
	/// The node this one belongs to.
	/// </summary>
	public ModelNode Parent
	{
		get {return m_parent;}
	}

	public virtual void AddChildNode(ModelNode child)
	{
		if (child.m_parent != null)
			child.m_parent.RemoveChildNode(child);
		m_children.Add(child);
		child.m_parent = this;
		SetDirty(ModelUpdateEventType.StructuralChange);
	}

	public virtual void RemoveChildNode(ModelNode child)
	{
		if (m_children.Contains(child))
		{
			m_children.Remove(child);
			child.m_parent = null;
			SetDirty(ModelUpdateEventType.StructuralChange);
		}
	}

	/// <summary>
	/// The node with the id in this subtree, or null.
	/// </summary>
	public ModelNode FindNode(Guid id)
	{
		if (m_id == id)
			return this;
		foreach (ModelNode child in m_children)
		{
			ModelNode found = child.FindNode(id);
			if (found != null)
				return found;
		}
		return null;
	}

	public ModelNode FindNodeById(Guid id)
	{
		return FindNode(id);
	}

	public ModelNode FindNodeByGuid(Guid id)
	{
		return FindNode(id);
	}

	/// <summary>
	/// How many nodes of the type (or derived from it) the subtree holds.
	/// </summary>
	public int GetMatchingChildCount(Type type)
	{
		int count = 0;
		foreach (ModelNode child in m_children)
		{
			if (type != null && type.IsInstanceOfType(child))
				count++;
			count += child.GetMatchingChildCount(type);
		}
		return count;
	}

	/// <summary>
	/// The model this node belongs to.
	/// </summary>
	public DiagramModel Model
	{
		get
		{
			ModelNode node = this;
			while (node.m_parent != null)
				node = node.m_parent;
			return node as DiagramModel;
		}
	}

	public virtual bool IsFolder
	{
		get {return false;}
	}

	public virtual bool IsContainer
	{
		get {return false;}
	}

	public virtual bool CanLinkTo
	{
		get {return false;}
	}

	public virtual int SmallImageIndex
	{
		get {return 0;}
	}

	public virtual int SmallExpandedImageIndex
	{
		get {return SmallImageIndex;}
	}
	#endregion

	#region Changes
	/// <summary>
	/// Passes a change up to the model, which raises its update event.
	/// </summary>
	public virtual void SetDirty(ModelUpdateEventType eventType)
	{
		if (m_parent != null)
			m_parent.SetDirty(eventType);
	}

	/// <summary>
	/// Records an action done on the node's diagram in the model's undo history.
	/// </summary>
	public virtual void AddCommandAction(ActionBase action, bool modified)
	{
		DiagramModel model = Model;
		if (model != null)
			model.RecordAction(action, modified);
	}
	#endregion

	#region Export
	/// <summary>
	/// Adds the node's entry to an export's table of contents.
	/// </summary>
	public virtual void ExportTOC(DiagramExporter exporter, IDiagramExporter target)
	{
		target.AddTOCEntry(m_id, Name, Location, string.Empty);
	}

	/// <summary>
	/// Exports the node's diagram (nodes without one export nothing).
	/// </summary>
	public virtual void ExportDiagram(DiagramExporter exporter, IDiagramExporter target)
	{
	}
	#endregion

	#region Diagram content
	/// <summary>
	/// The diagram this node holds, or null.
	/// </summary>
	public virtual EditContext Content
	{
		get {return null;}
	}

	/// <summary>
	/// The diagram's header, which holds its lifelines.
	/// </summary>
	public SequenceHeader DataTipProvider
	{
		get {return Content == null ? null : Content.Header;}
	}

	public virtual NoteDisplayLevel Level
	{
		get {return Content == null ? NoteDisplayLevel.Detailed : Content.NoteLevel;}
	}

	public DiagramElement FindElement(Guid id)
	{
		return Content == null ? null : Content.FindElement(id);
	}

	public ElementData FindByLabel(string label)
	{
		return Content == null ? null : Content.FindElementData(label);
	}
	#endregion
}
