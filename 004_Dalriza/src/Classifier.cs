using System;
using System.Collections;
using Dalriza.SDB;

/// <summary>
/// A model node that stands for a class of lifelines: it keeps the names used with its
/// lifelines (messages and their attributes per target classifier, states, actions, block texts,
/// timers), which the edit pages offer.
/// </summary>
public abstract partial class Classifier : ModelElement, IClassifier
{
	private Hashtable m_messageNames = new Hashtable();
	private Hashtable m_attributeNames = new Hashtable();
	private ArrayList m_states = new ArrayList();
	private ArrayList m_actions = new ArrayList();
	private ArrayList m_blockTexts = new ArrayList();
	private ArrayList m_timers = new ArrayList();
	private bool m_temporary;

	public string ClassifierName
	{
		get {return Name;}
	}

	public Guid ClassifierId
	{
		get {return Id;}
	}

	public bool Temporary
	{
		get {return m_temporary;}
		set {m_temporary = value;}
	}

	public bool Matches(IClassifier other)
	{
		return other != null && other.ClassifierId == ClassifierId;
	}

	private static Guid KeyOf(IClassifier target)
	{
		return target == null ? Guid.Empty : target.ClassifierId;
	}

	private static ArrayList ListOf(Hashtable table, Guid key)
	{
		ArrayList list = table[key] as ArrayList;
		if (list == null)
		{
			list = new ArrayList();
			table[key] = list;
		}
		return list;
	}

	private void AddName(ArrayList list, string name)
	{
		if (name != null && name.Length > 0 && !list.Contains(name))
		{
			list.Add(name);
			SetDirty(ModelUpdateEventType.ContentChange);
		}
	}

	private static string[] ToArray(ArrayList list)
	{
		return (string[])list.ToArray(typeof(string));
	}

	#region IClassifier
	public string[] GetMessageNames(IClassifier target) {return ToArray(ListOf(m_messageNames, KeyOf(target)));}
	public void AddMessageName(string name, IClassifier target) {AddName(ListOf(m_messageNames, KeyOf(target)), name);}
	public string[] GetMessageAttributeNames(IClassifier target) {return ToArray(ListOf(m_attributeNames, KeyOf(target)));}
	public void AddMessageAttributeName(string name, IClassifier target) {AddName(ListOf(m_attributeNames, KeyOf(target)), name);}
	public string[] GetStateNames() {return ToArray(m_states);}
	public void AddStateName(string name) {AddName(m_states, name);}
	public string[] GetActionNames() {return ToArray(m_actions);}
	public void AddActionName(string name) {AddName(m_actions, name);}
	public string[] GetBlockTexts() {return ToArray(m_blockTexts);}
	public void AddBlockText(string text) {AddName(m_blockTexts, text);}
	public string[] GetTimerNames() {return ToArray(m_timers);}
	public void AddTimerName(string name) {AddName(m_timers, name);}
	#endregion

	#region Lists as text (the classifier's form)
	/// <summary>
	/// The message names kept for a target classifier (Guid.Empty: any target); with combined,
	/// every target's names.
	/// </summary>
	public string[] GetMessageNames(Guid targetId, bool combined)
	{
		if (!combined)
			return ToArray(ListOf(m_messageNames, targetId));
		ArrayList all = new ArrayList();
		foreach (ArrayList names in m_messageNames.Values)
		{
			foreach (string name in names)
			{
				if (!all.Contains(name))
					all.Add(name);
			}
		}
		return ToArray(all);
	}

	/// <summary>
	/// The targets that have message names of their own.
	/// </summary>
	public Guid[] GetMessageFromClassifierList()
	{
		ArrayList ids = new ArrayList();
		foreach (Guid id in m_messageNames.Keys)
		{
			if (id != Guid.Empty)
				ids.Add(id);
		}
		return (Guid[])ids.ToArray(typeof(Guid));
	}

	public void ClearMessages()
	{
		m_messageNames.Clear();
	}

	public void SetMessagesFromText(string text, Guid targetId)
	{
		m_messageNames[targetId] = ElementView2.GetArrayListFromText(text);
		SetDirty(ModelUpdateEventType.ContentChange);
	}

	public void SetStatesFromText(string text)
	{
		m_states = ElementView2.GetArrayListFromText(text);
		SetDirty(ModelUpdateEventType.ContentChange);
	}

	public void SetActionsFromText(string text)
	{
		m_actions = ElementView2.GetArrayListFromText(text);
		SetDirty(ModelUpdateEventType.ContentChange);
	}

	public void SetBlocksFromText(string text)
	{
		m_blockTexts = ElementView2.GetArrayListFromText(text);
		SetDirty(ModelUpdateEventType.ContentChange);
	}
	#endregion
}
