using System;
using System.Collections;
using Dalriza.SDB;
using Dalriza.SDB.Sequence;

/// <summary>
/// A relationship from one lifeline to another, which may name a corrective activity (another diagram).
/// </summary>
public class RelationshipDefinition : ElementBase
{
	private bool m_mandatory = false;
	private string m_reference = string.Empty;
	private Guid m_correctiveActivity = Guid.Empty;
	private bool m_hasFault = false;

	public RelationshipDefinition()
	{
	}

	/// <summary>
	/// Whether the relationship must hold.
	/// </summary>
	public bool Mandatory
	{
		get {return m_mandatory;}
		set
		{
			if (m_mandatory != value)
			{
				m_mandatory = value;
				SetDirty(ModelUpdateEventType.ContentChange);
			}
		}
	}

	/// <summary>
	/// The reference of the corrective activity.
	/// </summary>
	public string Reference
	{
		get {return m_reference;}
		set
		{
			if (m_reference != value)
			{
				m_reference = value;
				SetDirty(ModelUpdateEventType.ContentChange);
			}
		}
	}

	/// <summary>
	/// The id of the diagram node that corrects a fault.
	/// </summary>
	public Guid CorrectiveActivity
	{
		get {return m_correctiveActivity;}
		set
		{
			if (!object.Equals(m_correctiveActivity, value))
			{
				m_correctiveActivity = value;
				SetDirty(ModelUpdateEventType.ContentChange);
			}
		}
	}

	/// <summary>
	/// Whether the relationship is marked faulted.
	/// </summary>
	public bool HasFault
	{
		get {return m_hasFault;}
		set
		{
			if (m_hasFault != value)
			{
				m_hasFault = value;
				SetDirty(ModelUpdateEventType.ContentChange);
			}
		}
	}

	public override void Save(Element2 other)
	{
		base.Save(other);
		RelationshipDefinition copy = other as RelationshipDefinition;
		if (copy != null)
		{
			copy.m_mandatory = m_mandatory;
			copy.m_reference = m_reference;
			copy.m_correctiveActivity = m_correctiveActivity;
			copy.m_hasFault = m_hasFault;
		}
	}

	public override void Restore(Element2 other)
	{
		base.Restore(other);
		RelationshipDefinition copy = other as RelationshipDefinition;
		if (copy != null)
		{
			m_mandatory = copy.m_mandatory;
			m_reference = copy.m_reference;
			m_correctiveActivity = copy.m_correctiveActivity;
			m_hasFault = copy.m_hasFault;
		}
	}

	/// <summary>
	/// Whether the relationship is faulted and links to its corrective activity.
	/// </summary>
	public bool IsFaulted
	{
		get {return HasFault && CorrectiveActivity != Guid.Empty;}
	}

	/// <summary>
	/// Whether the relationship's link is shown (a mandatory one always is).
	/// </summary>
	public bool Needed
	{
		get {return Mandatory;}
	}

	/// <summary>
	/// The diagram node of the corrective activity, or null.
	/// </summary>
	public ModelNode FindCorrectiveActivity()
	{
		return CorrectiveActivity == Guid.Empty ? null : ModelNode.FindById(CorrectiveActivity);
	}
}
