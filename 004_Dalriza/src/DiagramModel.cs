using System;
using System.Collections;
using Dalriza.SDB;

/// <summary>
/// The model a document holds: the root of the model tree (folders, classifiers, diagrams), its
/// undo history, and the update event the views follow.
/// </summary>
[ElementKind(1)]
public partial class DiagramModel : ModelNode, IClassifierRepository
{
	private UndoManager2 m_undo = new UndoManager2();
	private bool m_modified;

	private Hashtable m_views = new Hashtable();

	public event EventHandler ModelUpdated;

	/// <summary>
	/// The node selected or changed (the model tree and the windows follow it).
	/// </summary>
	public event ElementLinkEventHandler UpdateClients;

	/// <summary>
	/// A new model holds its first sequence diagram.
	/// </summary>
	public DiagramModel()
	{
		aog = "Model";
		AddChildNode(new ActionItem("Sequence Diagram 1"));
		m_modified = false;
	}

	public override string SerializationTypeString
	{
		get {return "MODEL";}
	}

	public override bool IsContainer
	{
		get {return true;}
	}

	public UndoManager2 UndoManager
	{
		get {return m_undo;}
	}

	public bool IsModified
	{
		get {return m_modified;}
		set {m_modified = value;}
	}

	public override void SetDirty(ModelUpdateEventType eventType)
	{
		if (eventType != ModelUpdateEventType.None)
		{
			m_modified = true;
			if (ModelUpdated != null)
				ModelUpdated(this, EventArgs.Empty);
		}
	}

	/// <summary>
	/// Tells the model tree and the windows that a node (null: the model) changed.
	/// </summary>
	public void FireUpdateEvent(ModelNode node, ModelUpdateEventType eventType, int detail)
	{
		SetDirty(eventType);
		if (UpdateClients != null)
			UpdateClients(this, new ElementEventArgs(node));
	}

	public void AddUpdateClient(ElementLinkEventHandler handler)
	{
		UpdateClients += handler;
	}

	public void RemoveUpdateClient(ElementLinkEventHandler handler)
	{
		UpdateClients -= handler;
	}

	/// <summary>
	/// The window open on a node, or null.
	/// </summary>
	public System.Windows.Forms.Form GetViewForNode(ModelNode node)
	{
		System.Windows.Forms.Form view = node == null ? null : m_views[node] as System.Windows.Forms.Form;
		if (view != null && view.IsDisposed)
		{
			m_views.Remove(node);
			return null;
		}
		return view;
	}

	public void SetViewForNode(ModelNode node, System.Windows.Forms.Form view)
	{
		if (view == null)
			m_views.Remove(node);
		else
			m_views[node] = view;
	}

	/// <summary>
	/// Puts an action done on the model on the undo stack.
	/// </summary>
	public void RecordAction(ActionBase action, bool modified)
	{
		m_undo.Record(action);
		m_undo.ClearRedo();
		if (modified)
			m_modified = true;
	}

	/// <summary>
	/// The kinds of node a new item can be: a sequence diagram, a classifier, a folder.
	/// </summary>
	public static ArrayList GetElementDescriptors()
	{
		ArrayList descriptors = new ArrayList();
		descriptors.Add(new ElementDescriptor(typeof(ActionItem), "Sequence Diagram", "Diagrams", null, "A sequence diagram.", true, true));
		descriptors.Add(new ElementDescriptor(typeof(ClassDefinition), "Classifier", "Model", null, "A classifier that lifelines are instances of.", false, true));
		descriptors.Add(new ElementDescriptor(typeof(FolderNode), "Folder", "Model", null, "A folder for diagrams and classifiers.", false, true));
		return descriptors;
	}

	#region Classifiers
	/// <summary>
	/// The model's classifiers, depth first.
	/// </summary>
	public ArrayList GetClassifierList()
	{
		ArrayList list = new ArrayList();
		CollectClassifiers(this, list);
		return list;
	}

	private static void CollectClassifiers(ModelNode node, ArrayList list)
	{
		foreach (ModelNode child in node.ChildNodes)
		{
			if (child is Classifier)
				list.Add(child);
			CollectClassifiers(child, list);
		}
	}

	/// <summary>
	/// A new classifier of the name in the node (the model when null); the trees show it.
	/// </summary>
	public IClassifier CreateNewClassifier(string name, bool temporary, ModelNode parent)
	{
		ClassDefinition classifier = new ClassDefinition(name);
		classifier.Temporary = temporary;
		(parent == null ? (ModelNode)this : parent).AddChildNode(classifier);
		FireUpdateEvent(null, ModelUpdateEventType.StructuralChange, 0);
		return classifier;
	}

	/// <summary>
	/// Gives each lifeline of the model's diagrams that has no classifier the classifier of its name (a new one beside
	/// its diagram when the model has none); each lifeline's classifier then takes the names the diagram's elements use
	/// with it (InitializeClassifiers).
	/// </summary>
	public void ImportClassifiersFromDiagrams()
	{
		foreach (ModelNode node in GetDiagramNodes())
		{
			EditContext diagram = ((ActionItem)node).Diagram;
			foreach (DiagramElement element in diagram.Header.SubElements)
			{
				ElementData lifeline = element as ElementData;
				if (lifeline == null || lifeline.Classifier != null || lifeline.Name.Length == 0)
					continue;
				IClassifier classifier = null;
				foreach (IClassifier existing in GetClassifierList())
				{
					if (existing.ClassifierName == lifeline.Name)
						classifier = existing;
				}
				lifeline.Classifier = classifier != null ? classifier : CreateNewClassifier(lifeline.Name, false, node.Parent);
			}
			foreach (DiagramElement element in diagram.Header.SubElements)
			{
				ElementData lifeline = element as ElementData;
				if (lifeline != null && lifeline.Classifier != null)
					diagram.Body.InitializeClassifiers(lifeline.Classifier, lifeline);
			}
		}
	}
	#endregion

	/// <summary>
	/// The diagrams (nodes that hold one) of the model, depth first.
	/// </summary>
	public ArrayList GetDiagramNodes()
	{
		ArrayList list = new ArrayList();
		CollectDiagrams(this, list);
		return list;
	}

	private static void CollectDiagrams(ModelNode node, ArrayList list)
	{
		foreach (ModelNode child in node.ChildNodes)
		{
			if (child.Content != null)
				list.Add(child);
			CollectDiagrams(child, list);
		}
	}
}
