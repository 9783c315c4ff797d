using System;
using System.Collections;
using Dalriza.SDB;
using Dalriza.SDB.Sequence;

/// <summary>
/// A timer started on a lifeline (Source), with a value.
/// </summary>
public class TimerSet : ElementBase
{
	private bool m_option = false;
	private string m_value = string.Empty;

	public TimerSet()
	{
	}

	/// <summary>
	/// The timer's option (shown in its edit page).
	/// </summary>
	public bool Option
	{
		get {return m_option;}
		set
		{
			if (m_option != value)
			{
				m_option = value;
				SetDirty(ModelUpdateEventType.ContentChange);
			}
		}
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
			copy.m_option = m_option;
			copy.m_value = m_value;
		}
	}

	public override void Restore(Element2 other)
	{
		base.Restore(other);
		TimerSet copy = other as TimerSet;
		if (copy != null)
		{
			m_option = copy.m_option;
			m_value = copy.m_value;
		}
	}

	public bool IsOptionSet()
	{
		return Option;
	}

	public void SetOption(bool value)
	{
		Option = value;
	}

	public override bool IsComplete
	{
		get {return Source != null;}
	}

	protected override AppearanceSettings CreateAppearance()
	{
		return new TimerAppearance();
	}
}
