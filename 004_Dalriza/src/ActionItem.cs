using System;
using System.Collections;
using Dalriza.SDB;

/// <summary>
/// The model tree node of a sequence diagram: it holds the diagram (an EditContext with its
/// header of lifelines and its body).
/// </summary>
[ElementKind(20)]
public partial class ActionItem : ModelElement
{
	private EditContext m_diagram;

	public ActionItem() : this(string.Empty)
	{
	}

	public ActionItem(string name)
	{
		aog = name == null ? string.Empty : name;
		m_diagram = new EditContext(this);
	}

	public override string SerializationTypeString
	{
		get {return "DIAGRAM";}
	}

	public override EditContext Content
	{
		get {return m_diagram;}
	}

	/// <summary>
	/// The diagram the node holds.
	/// </summary>
	public EditContext Diagram
	{
		get {return m_diagram;}
	}

	/// <summary>
	/// A new diagram made from another: copies of its lifelines and, unless header only, of its body,
	/// whose elements the mapper joins to the copied lifelines.
	/// </summary>
	public override void InitializeFromTemplate(object template, bool headerOnly)
	{
		ActionItem other = template as ActionItem;
		if (other == null)
			return;
		ElementMapper mapper = new ElementMapper();
		m_diagram.Header.InitializeFromTemplate(other.Diagram.Header, mapper);
		if (!headerOnly)
			m_diagram.Body.InitializeFromTemplate(other.Diagram.Body, mapper);
	}

	#region Names kept for the diagram
	private ArrayList m_timerNames = new ArrayList();
	private Hashtable m_messageAttributes = new Hashtable();
	private bool m_nameTimersEvents;
	private bool m_showMessageArguments = true;
	private bool m_showCombinedArguments;

	/// <summary>
	/// The timer names the diagram offers.
	/// </summary>
	public ArrayList GetTimerNames()
	{
		return m_timerNames;
	}

	/// <summary>
	/// Takes the timer names from a text, one a line.
	/// </summary>
	public void SetTimersFromText(string text)
	{
		m_timerNames = ElementView2.GetArrayListFromText(text);
		SetDirty(ModelUpdateEventType.ContentChange);
	}

	/// <summary>
	/// Whether timers are named as events (else as commands).
	/// </summary>
	public bool NameTimersEvents
	{
		get {return m_nameTimersEvents;}
		set {m_nameTimersEvents = value; SetDirty(ModelUpdateEventType.ContentChange);}
	}

	public bool ShowMessageArguments
	{
		get {return m_showMessageArguments;}
		set {m_showMessageArguments = value; SetDirty(ModelUpdateEventType.ContentChange);}
	}

	/// <summary>
	/// Whether the message attributes are one list for all classifiers.
	/// </summary>
	public bool ShowCombinedArguments
	{
		get {return m_showCombinedArguments;}
		set {m_showCombinedArguments = value;}
	}

	/// <summary>
	/// The message attribute names kept for a classifier (Guid.Empty: the diagram's own); with
	/// combined, every classifier's names.
	/// </summary>
	public ArrayList GetMessageAttributeNames(Guid classifierId, bool combined)
	{
		if (combined)
		{
			ArrayList all = new ArrayList();
			foreach (ArrayList names in m_messageAttributes.Values)
			{
				foreach (string name in names)
				{
					if (!all.Contains(name))
						all.Add(name);
				}
			}
			return all;
		}
		ArrayList list = m_messageAttributes[classifierId] as ArrayList;
		return list == null ? new ArrayList() : list;
	}

	/// <summary>
	/// The classifiers that have message attribute names of their own.
	/// </summary>
	public Guid[] GetMessageAttributeFromClassifierList()
	{
		ArrayList ids = new ArrayList();
		foreach (Guid id in m_messageAttributes.Keys)
		{
			if (id != Guid.Empty)
				ids.Add(id);
		}
		return (Guid[])ids.ToArray(typeof(Guid));
	}

	public void ClearMessageAttributes()
	{
		m_messageAttributes.Clear();
	}

	public void SetMessageAttributesFromText(string text, Guid classifierId)
	{
		m_messageAttributes[classifierId] = ElementView2.GetArrayListFromText(text);
		SetDirty(ModelUpdateEventType.ContentChange);
	}

	/// <summary>
	/// The model the diagram belongs to (its classifiers).
	/// </summary>
	public DiagramModel Document
	{
		get {return Model;}
	}
	#endregion

	public override int SmallImageIndex
	{
		get {return 3;}
	}
}
