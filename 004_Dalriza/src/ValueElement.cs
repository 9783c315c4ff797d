using System;
using System.Collections;
using Dalriza.SDB;
using Dalriza.SDB.Sequence;

/// <summary>
/// A value lane in the header, with the room it takes in the body.
/// </summary>
public class ValueElement : ElementData
{
	private Colour m_expandAmount = ElementData.ElementAppearance.NoId;
	private Colour m_shrinkAmount = ElementData.ElementAppearance.NoId;

	public ValueElement()
	{
	}

	/// <summary>
	/// How far the value widens its lifeline.
	/// </summary>
	public Colour ExpandAmount
	{
		get {return m_expandAmount;}
		set
		{
			if (Colour.AreDifferent(m_expandAmount, value))
			{
				m_expandAmount = value;
				SetDirty(ModelUpdateEventType.ContentChange);
			}
		}
	}

	/// <summary>
	/// How far the value narrows its lifeline.
	/// </summary>
	public Colour ShrinkAmount
	{
		get {return m_shrinkAmount;}
		set
		{
			if (Colour.AreDifferent(m_shrinkAmount, value))
			{
				m_shrinkAmount = value;
				SetDirty(ModelUpdateEventType.ContentChange);
			}
		}
	}

	/// <summary>
	/// A value is named by its text (its page edits the text as the name).
	/// </summary>
	public override string ElementName
	{
		get {return Text;}
	}

	public override void Save(Element2 other)
	{
		base.Save(other);
		ValueElement copy = other as ValueElement;
		if (copy != null)
		{
			copy.m_expandAmount = m_expandAmount;
			copy.m_shrinkAmount = m_shrinkAmount;
		}
	}

	public override void Restore(Element2 other)
	{
		base.Restore(other);
		ValueElement copy = other as ValueElement;
		if (copy != null)
		{
			m_expandAmount = copy.m_expandAmount;
			m_shrinkAmount = copy.m_shrinkAmount;
		}
	}

	public void SetExpandAmount(Colour value)
	{
		ExpandAmount = value;
	}

	public void SetShrinkAmount(Colour value)
	{
		ShrinkAmount = value;
	}

	protected override AppearanceSettings CreateAppearance()
	{
		return new MessageAppearance();
	}
}
