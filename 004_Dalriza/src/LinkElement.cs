using System;
using System.Collections;
using Dalriza.SDB;
using Dalriza.SDB.Sequence;

/// <summary>
/// A link from a lifeline to another diagram.
/// </summary>
public class LinkElement : EndpointElement2
{
	private bool m_useSourceAsNewElementSource = false;

	public LinkElement()
	{
	}

	/// <summary>
	/// Whether a new element put after the link stands on its source.
	/// </summary>
	public bool UseSourceAsNewElementSource
	{
		get {return m_useSourceAsNewElementSource;}
		set
		{
			if (m_useSourceAsNewElementSource != value)
			{
				m_useSourceAsNewElementSource = value;
				SetDirty(ModelUpdateEventType.ContentChange);
			}
		}
	}

	public override void Save(Element2 other)
	{
		base.Save(other);
		LinkElement copy = other as LinkElement;
		if (copy != null)
		{
			copy.m_useSourceAsNewElementSource = m_useSourceAsNewElementSource;
		}
	}

	public override void Restore(Element2 other)
	{
		base.Restore(other);
		LinkElement copy = other as LinkElement;
		if (copy != null)
		{
			m_useSourceAsNewElementSource = copy.m_useSourceAsNewElementSource;
		}
	}
}
