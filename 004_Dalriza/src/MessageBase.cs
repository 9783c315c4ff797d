using System;
using System.Collections;
using Dalriza.SDB;
using Dalriza.SDB.Sequence;

/// <summary>
/// Base of the messages that run from one lifeline to another (call, return, creation,
/// destruction); their view draws the line between the two lifelines with its end points.
/// </summary>
public class MessageBase : ElementBase
{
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

	private ElementData m_source;
	private ElementData m_target;

	public MessageBase()
	{
	}

	public MessageBase(ElementData source, ElementData target)
	{
		m_source = source;
		m_target = target;
	}

	/// <summary>
	/// The lifeline the message starts at.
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
	/// The lifeline the message goes to.
	/// </summary>
	public ElementData Target
	{
		get {return m_target;}
		set
		{
			if (value != m_target)
			{
				m_target = value;
				SetDirty(ModelUpdateEventType.StructuralChange);
			}
		}
	}

	public override bool IsComplete
	{
		get {return m_source != null && m_target != null;}
	}

	public override bool IsRelated(ElementData data)
	{
		return data != null && (data == m_source || data == m_target);
	}

	protected override AppearanceSettings CreateAppearance()
	{
		return new EndPointStyle();
	}

	/// <summary>
	/// Fills in the end point style from the diagram's styles (the kind of message decides which).
	/// </summary>
	protected virtual void ResolveSpecificMessageAppearance(EndPointStyle values)
	{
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
			message.m_source = m_source;
			message.m_target = m_target;
		}
	}

	public override void Restore(Element2 other)
	{
		base.Restore(other);
		MessageBase message = other as MessageBase;
		if (message != null)
		{
			m_source = message.m_source;
			m_target = message.m_target;
		}
	}

	public override void InitializeFromTemplate(DiagramElement template, ElementMapper context)
	{
		base.InitializeFromTemplate(template, context);
		MessageBase message = template as MessageBase;
		if (message != null)
		{
			m_source = context.GetMatchingElement(message.m_source) as ElementData;
			m_target = context.GetMatchingElement(message.m_target) as ElementData;
		}
	}
}
