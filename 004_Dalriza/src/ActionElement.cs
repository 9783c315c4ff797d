using System;
using System.Collections;
using Dalriza.SDB;
using Dalriza.SDB.Sequence;

/// <summary>
/// An action that a lifeline carries out, shown as a box on its lifeline.
/// </summary>
public class ActionElement : ElementBase
{
	private bool m_alignWithGuideline = false;
	private bool m_isDestinationLocked = false;
	private bool m_secondaryOption = false;

	public ActionElement()
	{
	}

	/// <summary>
	/// Whether the action stands on the guideline of the element before it.
	/// </summary>
	public bool AlignWithGuideline
	{
		get {return m_alignWithGuideline;}
		set
		{
			if (m_alignWithGuideline != value)
			{
				m_alignWithGuideline = value;
				SetDirty(ModelUpdateEventType.ContentChange);
			}
		}
	}

	/// <summary>
	/// Whether the action keeps its lifeline when elements around it move.
	/// </summary>
	public bool IsDestinationLocked
	{
		get {return m_isDestinationLocked;}
		set
		{
			if (m_isDestinationLocked != value)
			{
				m_isDestinationLocked = value;
				SetDirty(ModelUpdateEventType.ContentChange);
			}
		}
	}

	/// <summary>
	/// The action's second option (shown in its edit page).
	/// </summary>
	public bool SecondaryOption
	{
		get {return m_secondaryOption;}
		set
		{
			if (m_secondaryOption != value)
			{
				m_secondaryOption = value;
				SetDirty(ModelUpdateEventType.ContentChange);
			}
		}
	}

	public override void Save(Element2 other)
	{
		base.Save(other);
		ActionElement copy = other as ActionElement;
		if (copy != null)
		{
			copy.m_alignWithGuideline = m_alignWithGuideline;
			copy.m_isDestinationLocked = m_isDestinationLocked;
			copy.m_secondaryOption = m_secondaryOption;
		}
	}

	public override void Restore(Element2 other)
	{
		base.Restore(other);
		ActionElement copy = other as ActionElement;
		if (copy != null)
		{
			m_alignWithGuideline = copy.m_alignWithGuideline;
			m_isDestinationLocked = copy.m_isDestinationLocked;
			m_secondaryOption = copy.m_secondaryOption;
		}
	}

	/// <summary>
	/// An action's name is its Name (what its page edits and its view shows), not its text.
	/// </summary>
	public override string GetElementName()
	{
		return Name;
	}

	/// <summary>
	/// Its lifeline's classifier keeps the action's name (as the action page adds it).
	/// </summary>
	public override void InitializeClassifier(IClassifier classifier, ElementData data)
	{
		if (data == Source)
			classifier.AddActionName(Name);
	}
}
