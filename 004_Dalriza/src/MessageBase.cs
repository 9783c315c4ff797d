using System;
using System.Collections;
using Dalriza.SDB;
using Dalriza.SDB.Sequence;

/// <summary>
/// Base of the messages that run from one lifeline (Source) to another (Destination): calls,
/// returns, creations, destructions; their view draws the line between the two lifelines with
/// its end points.
/// </summary>
public class MessageBase : ElementBase
{
	/// <summary>
	/// A message's name is its text (what its view shows and its page edits).
	/// </summary>
	public override string Name
	{
		get {return Text;}
		set {Text = value;}
	}

	/// <summary>
	/// The appearance of a message's line and its end points.
	/// </summary>
	[Serializable]
	public class EndPointStyle : ElementBase.Appearance2
	{
		private Dalriza.SDB.EndPointStyle m_start = Dalriza.SDB.EndPointStyle.None;
		private Dalriza.SDB.EndPointStyle m_end = Dalriza.SDB.EndPointStyle.Full;

		public Dalriza.SDB.EndPointStyle StartStyle
		{
			get {return m_start;}
			set {m_start = value;}
		}

		public Dalriza.SDB.EndPointStyle EndStyle
		{
			get {return m_end;}
			set {m_end = value;}
		}
	}

	private string m_attributes = string.Empty;
	private string m_returnText = string.Empty;
	private bool m_asynchronous;
	private bool m_returnable;
	private bool m_embeddedReturn;

	public MessageBase()
	{
	}

	public MessageBase(ElementData source, ElementData destination)
	{
		Source = source;
		Destination = destination;
	}

	/// <summary>
	/// The message's arguments.
	/// </summary>
	public string Attributes
	{
		get {return m_attributes;}
		set {m_attributes = value == null ? string.Empty : value; SetDirty(ModelUpdateEventType.ContentChange);}
	}

	public bool IsAsynchronous
	{
		get {return m_asynchronous;}
		set {m_asynchronous = value; SetDirty(ModelUpdateEventType.ContentChange);}
	}

	public bool IsSynchronous
	{
		get {return !m_asynchronous;}
		set {IsAsynchronous = !value;}
	}

	/// <summary>
	/// True for a message that answers a call.
	/// </summary>
	public virtual bool IsReturnMessage
	{
		get {return false;}
	}

	/// <summary>
	/// Whether the call is answered.
	/// </summary>
	public bool IsReturnable
	{
		get {return m_returnable;}
		set {m_returnable = value; SetDirty(ModelUpdateEventType.ContentChange);}
	}

	/// <summary>
	/// Whether the answer is shown with the call (no return message of its own).
	/// </summary>
	public bool EmbeddedReturn
	{
		get {return m_embeddedReturn;}
		set {m_embeddedReturn = value; SetDirty(ModelUpdateEventType.ContentChange);}
	}

	public string ReturnText
	{
		get {return m_returnText;}
		set {m_returnText = value == null ? string.Empty : value; SetDirty(ModelUpdateEventType.ContentChange);}
	}

	/// <summary>
	/// Whether a new element put after the message stands on its source (else its destination).
	/// </summary>
	public virtual bool UseSourceAsNewElementSource
	{
		get {return false;}
	}

	public override bool IsComplete
	{
		get {return Source != null && Destination != null;}
	}

	protected override AppearanceSettings CreateAppearance()
	{
		return new EndPointStyle();
	}

	/// <summary>
	/// Fills in the end point style from the diagram's styles (the kind of message decides which):
	/// an asynchronous message ends in an open arrow head.
	/// </summary>
	protected virtual void ResolveSpecificMessageAppearance(EndPointStyle values)
	{
		if (m_asynchronous)
			values.EndStyle = Dalriza.SDB.EndPointStyle.Asynchronous;
	}

	protected override void ResolveAppearance(AppearanceValues values)
	{
		base.ResolveAppearance(values);
		EndPointStyle style = values as EndPointStyle;
		if (style != null)
			ResolveSpecificMessageAppearance(style);
	}

	public override void Save(Element2 other)
	{
		base.Save(other);
		MessageBase message = other as MessageBase;
		if (message != null)
		{
			message.m_attributes = m_attributes;
			message.m_returnText = m_returnText;
			message.m_asynchronous = m_asynchronous;
			message.m_returnable = m_returnable;
			message.m_embeddedReturn = m_embeddedReturn;
		}
	}

	public override void Restore(Element2 other)
	{
		base.Restore(other);
		MessageBase message = other as MessageBase;
		if (message != null)
		{
			m_attributes = message.m_attributes;
			m_returnText = message.m_returnText;
			m_asynchronous = message.m_asynchronous;
			m_returnable = message.m_returnable;
			m_embeddedReturn = message.m_embeddedReturn;
		}
	}

	/// <summary>
	/// The receiving lifeline's classifier keeps the message's name and attributes for the sender's classifier (as the
	/// message page adds them).
	/// </summary>
	public override void InitializeClassifier(IClassifier classifier, ElementData data)
	{
		if (data == Destination)
		{
			IClassifier sender = Source == null ? null : Source.Classifier;
			classifier.AddMessageName(Name, sender);
			classifier.AddMessageAttributeName(Attributes, sender);
		}
	}
}
