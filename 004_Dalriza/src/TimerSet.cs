using Dalriza.SDB;

/// <summary>
/// A timer started on a lifeline (Source), with a value.
/// </summary>
public class TimerSet : TimerElement
{
	private string m_value = string.Empty;

	public TimerSet()
	{
	}

	/// <summary>
	/// The time the timer runs.
	/// </summary>
	public string Value
	{
		get {return m_value;}
		set
		{
			if (m_value != value)
			{
				m_value = value;
				SetDirty(ModelUpdateEventType.ContentChange);
			}
		}
	}

	public override void Save(Element2 other)
	{
		base.Save(other);
		TimerSet copy = other as TimerSet;
		if (copy != null)
		{
			copy.m_value = m_value;
		}
	}

	public override void Restore(Element2 other)
	{
		base.Restore(other);
		TimerSet copy = other as TimerSet;
		if (copy != null)
		{
			m_value = copy.m_value;
		}
	}
}
