using Dalriza.SDB;

/// <summary>
/// A timer event on a lifeline (Source): started (TimerSet), stopped (TimerReset) or run out (TimerSignal), with its option.
/// </summary>
public abstract class TimerElement : EndpointElement2
{
	private bool m_option = false;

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

	public override void Save(Element2 other)
	{
		base.Save(other);
		TimerElement copy = other as TimerElement;
		if (copy != null)
		{
			copy.m_option = m_option;
		}
	}

	public override void Restore(Element2 other)
	{
		base.Restore(other);
		TimerElement copy = other as TimerElement;
		if (copy != null)
		{
			m_option = copy.m_option;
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

	/// <summary>
	/// A timer's name is its Name (what its page edits and its view shows), not its text.
	/// </summary>
	public override string GetElementName()
	{
		return Name;
	}

	protected override AppearanceSettings CreateAppearance()
	{
		return new TimerAppearance();
	}
}
