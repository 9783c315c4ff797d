using System;
using System.Collections;
using Dalriza.SDB;
using Dalriza.SDB.Sequence;

/// <summary>
/// A brace with documentation text beside a range of the diagram (a scenario).
/// </summary>
public class DocumentedElement : ElementBase
{
	private bool m_toCreate = false;
	private bool m_toProceed = false;

	public DocumentedElement()
	{
	}

	/// <summary>
	/// A scenario's name is its text, the title its page edits (its brace and its printed documentation show it).
	/// </summary>
	public override string Name
	{
		get {return Text;}
		set {Text = value;}
	}

	/// <summary>
	/// Whether the scenario creates what it documents.
	/// </summary>
	public bool ToCreate
	{
		get {return m_toCreate;}
		set
		{
			if (m_toCreate != value)
			{
				m_toCreate = value;
				SetDirty(ModelUpdateEventType.ContentChange);
			}
		}
	}

	/// <summary>
	/// Whether the brace stands on the right (the scenario proceeds).
	/// </summary>
	public bool ToProceed
	{
		get {return m_toProceed;}
		set
		{
			if (m_toProceed != value)
			{
				m_toProceed = value;
				SetDirty(ModelUpdateEventType.ContentChange);
			}
		}
	}

	public override void Save(Element2 other)
	{
		base.Save(other);
		DocumentedElement copy = other as DocumentedElement;
		if (copy != null)
		{
			copy.m_toCreate = m_toCreate;
			copy.m_toProceed = m_toProceed;
		}
	}

	public override void Restore(Element2 other)
	{
		base.Restore(other);
		DocumentedElement copy = other as DocumentedElement;
		if (copy != null)
		{
			m_toCreate = copy.m_toCreate;
			m_toProceed = copy.m_toProceed;
		}
	}

	/// <summary>
	/// The scenario's id (the element's id).
	/// </summary>
	public Guid ID
	{
		get {return ElementId;}
	}
}
