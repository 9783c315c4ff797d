using System;
using Dalriza.SDB;

/// <summary>
/// A classifier of the model: its name, namespace and description, how its lists behave, and
/// the names used with it.
/// </summary>
[ElementKind(21)]
public class ClassDefinition : Classifier
{
	/// <summary>
	/// A group of message names (kept for the model's stored form).
	/// </summary>
	public class MessageGroup : IModelElement
	{
		private Guid m_target;
		private string m_names = string.Empty;

		public Guid Target
		{
			get {return m_target;}
			set {m_target = value;}
		}

		public string Names
		{
			get {return m_names;}
			set {m_names = value == null ? string.Empty : value;}
		}

		public string SerializationTypeString
		{
			get {return "MESSAGEGROUP";}
		}

		public void Write(IModelWriter writer, bool containing)
		{
			writer.StartModelElement(this, containing);
			writer.Write("Target", m_target.ToString());
			writer.Write("Names", m_names);
			writer.EndModelElement(containing);
		}

		public void Read(IXmlReader reader, IModelNode node)
		{
			m_target = new Guid(reader.String("Target", node));
			Names = reader.String("Names", node);
		}
	}

	private string m_namespace = string.Empty;
	private string m_description = string.Empty;
	private bool m_messagesGlobal;
	private bool m_ignoreCase;
	private bool m_stripParameters;

	public ClassDefinition()
	{
	}

	public ClassDefinition(string name)
	{
		aog = name == null ? string.Empty : name;
	}

	public override string SerializationTypeString
	{
		get {return "CLASSIFIER";}
	}

	public override int SmallImageIndex
	{
		get {return 4;}
	}

	public string Namespace
	{
		get {return m_namespace;}
		set {m_namespace = value == null ? string.Empty : value; SetModified();}
	}

	public string Description
	{
		get {return m_description;}
		set {m_description = value == null ? string.Empty : value; SetModified();}
	}

	/// <summary>
	/// Whether the message names are one list for every target (else a list per target).
	/// </summary>
	public bool MessagesGlobal
	{
		get {return m_messagesGlobal;}
		set {m_messagesGlobal = value; SetModified();}
	}

	public bool IgnoreCase
	{
		get {return m_ignoreCase;}
		set {m_ignoreCase = value; SetModified();}
	}

	/// <summary>
	/// Whether a message's parameters are left out of the names kept.
	/// </summary>
	public bool StripParameters
	{
		get {return m_stripParameters;}
		set {m_stripParameters = value; SetModified();}
	}

	/// <summary>
	/// The classifier changed (its editor window shows it again).
	/// </summary>
	public event EventHandler Modified;

	/// <summary>
	/// A new name (typed in place in the classifier tree, say) changes the classifier.
	/// </summary>
	public override string Name
	{
		get {return base.Name;}
		set {base.Name = value; SetModified();}
	}

	private void SetModified()
	{
		SetDirty(ModelUpdateEventType.ContentChange);
		if (Modified != null)
			Modified(this, EventArgs.Empty);
	}

	/// <summary>
	/// While set, the lists are not updated from the diagrams (the classifier's form edits them).
	/// </summary>
	public bool MessageUpdatesSuspended {get; set;}
	public bool StateUpdatesSuspended {get; set;}
	public bool ActionUpdatesSuspended {get; set;}
	public bool BlockUpdatesSuspended {get; set;}
}
