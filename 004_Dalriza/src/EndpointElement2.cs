using System;
using System.Collections;
using Dalriza.SDB;
using Dalriza.SDB.Sequence;

/// <summary>
/// An element that sits on one lifeline (Source): an activation, a creation, an end.
/// </summary>
public class EndpointElement2 : ElementBase
{
	private bool m_isDetached = false;

	public EndpointElement2()
	{
	}

	/// <summary>
	/// Whether the element no longer follows its lifeline.
	/// </summary>
	public bool IsDetached
	{
		get {return m_isDetached;}
		set
		{
			if (m_isDetached != value)
			{
				m_isDetached = value;
				SetDirty(ModelUpdateEventType.ContentChange);
			}
		}
	}

	public override void Save(Element2 other)
	{
		base.Save(other);
		EndpointElement2 copy = other as EndpointElement2;
		if (copy != null)
		{
			copy.m_isDetached = m_isDetached;
		}
	}

	public override void Restore(Element2 other)
	{
		base.Restore(other);
		EndpointElement2 copy = other as EndpointElement2;
		if (copy != null)
		{
			m_isDetached = copy.m_isDetached;
		}
	}
}
