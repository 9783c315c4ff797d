using System;
using System.Collections;
using Dalriza.SDB;
using Dalriza.SDB.Sequence;

/// <summary>
/// A state a lifeline (Source) enters at this point of the body.
/// </summary>
public class LifelineDefinition : ElementBase
{
	private bool m_isAbstractState = false;
	private bool m_isFinal = false;

	public LifelineDefinition()
	{
	}

	/// <summary>
	/// Whether the state is abstract (drawn with a dashed box).
	/// </summary>
	public bool IsAbstractState
	{
		get {return m_isAbstractState;}
		set
		{
			if (m_isAbstractState != value)
			{
				m_isAbstractState = value;
				SetDirty(ModelUpdateEventType.ContentChange);
			}
		}
	}

	/// <summary>
	/// Whether the state is the lifeline's last.
	/// </summary>
	public bool IsFinal
	{
		get {return m_isFinal;}
		set
		{
			if (m_isFinal != value)
			{
				m_isFinal = value;
				SetDirty(ModelUpdateEventType.ContentChange);
			}
		}
	}

	public override void Save(Element2 other)
	{
		base.Save(other);
		LifelineDefinition copy = other as LifelineDefinition;
		if (copy != null)
		{
			copy.m_isAbstractState = m_isAbstractState;
			copy.m_isFinal = m_isFinal;
		}
	}

	public override void Restore(Element2 other)
	{
		base.Restore(other);
		LifelineDefinition copy = other as LifelineDefinition;
		if (copy != null)
		{
			m_isAbstractState = copy.m_isAbstractState;
			m_isFinal = copy.m_isFinal;
		}
	}

	/// <summary>
	/// Its lifeline's classifier keeps the state's name (as the state page adds it).
	/// </summary>
	public override void InitializeClassifier(IClassifier classifier, ElementData data)
	{
		if (data == Source)
			classifier.AddStateName(Name);
	}
}
