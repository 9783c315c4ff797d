using System;
using System.Collections;
using Dalriza.SDB;
using Dalriza.SDB.Sequence;

/// <summary>
/// The start of a block (an operation, a loop, an alternative) on a lifeline (Source); its length is the activation it shows.
/// </summary>
public class BlockStart : BlockBegin
{
	public static readonly Colour DefaultLength = new Colour(-1, Colour.INCH);
	public static readonly Colour DefaultOffset = new Colour(0, Colour.INCH);

	private Colour m_length = DefaultLength;
	private Colour m_offset = DefaultOffset;
	private Colour m_duration = DefaultLength;
	private bool m_isOptional = false;
	private bool m_primaryFlag = true;
	private bool m_secondaryFlag = false;
	private bool m_tertiaryFlag = false;

	public BlockStart()
	{
	}

	/// <summary>
	/// The length of the activation (negative: the default).
	/// </summary>
	public Colour Length
	{
		get {return m_length;}
		set
		{
			if (Colour.AreDifferent(m_length, value))
			{
				m_length = value;
				SetDirty(ModelUpdateEventType.ContentChange);
			}
		}
	}

	/// <summary>
	/// How far the activation stands out from the lifeline.
	/// </summary>
	public Colour Offset
	{
		get {return m_offset;}
		set
		{
			if (Colour.AreDifferent(m_offset, value))
			{
				m_offset = value;
				SetDirty(ModelUpdateEventType.ContentChange);
			}
		}
	}

	/// <summary>
	/// How long the block lasts (negative: the default).
	/// </summary>
	public Colour Duration
	{
		get {return m_duration;}
		set
		{
			if (Colour.AreDifferent(m_duration, value))
			{
				m_duration = value;
				SetDirty(ModelUpdateEventType.ContentChange);
			}
		}
	}

	/// <summary>
	/// Whether the block is optional.
	/// </summary>
	public bool IsOptional
	{
		get {return m_isOptional;}
		set
		{
			if (m_isOptional != value)
			{
				m_isOptional = value;
				SetDirty(ModelUpdateEventType.ContentChange);
			}
		}
	}

	/// <summary>
	/// Whether the block is active (synchronous).
	/// </summary>
	public bool PrimaryFlag
	{
		get {return m_primaryFlag;}
		set
		{
			if (m_primaryFlag != value)
			{
				m_primaryFlag = value;
				SetDirty(ModelUpdateEventType.ContentChange);
			}
		}
	}

	/// <summary>
	/// Whether the block has a second brace.
	/// </summary>
	public bool SecondaryFlag
	{
		get {return m_secondaryFlag;}
		set
		{
			if (m_secondaryFlag != value)
			{
				m_secondaryFlag = value;
				SetDirty(ModelUpdateEventType.ContentChange);
			}
		}
	}

	/// <summary>
	/// Whether the block's activation stands outside the others.
	/// </summary>
	public bool TertiaryFlag
	{
		get {return m_tertiaryFlag;}
		set
		{
			if (m_tertiaryFlag != value)
			{
				m_tertiaryFlag = value;
				SetDirty(ModelUpdateEventType.ContentChange);
			}
		}
	}

	/// <summary>
	/// A block of another kind in whose place this one is put hands on all it holds (its lifeline, text and bars).
	/// </summary>
	public override bool InitializeFromCompatibleElement(DiagramElement compatibleElement)
	{
		BlockStart block = compatibleElement as BlockStart;
		if (block == null)
			return false;
		block.Save(this);
		return true;
	}

	public override void Save(Element2 other)
	{
		base.Save(other);
		BlockStart copy = other as BlockStart;
		if (copy != null)
		{
			copy.m_length = m_length;
			copy.m_offset = m_offset;
			copy.m_duration = m_duration;
			copy.m_isOptional = m_isOptional;
			copy.m_primaryFlag = m_primaryFlag;
			copy.m_secondaryFlag = m_secondaryFlag;
			copy.m_tertiaryFlag = m_tertiaryFlag;
		}
	}

	public override void Restore(Element2 other)
	{
		base.Restore(other);
		BlockStart copy = other as BlockStart;
		if (copy != null)
		{
			m_length = copy.m_length;
			m_offset = copy.m_offset;
			m_duration = copy.m_duration;
			m_isOptional = copy.m_isOptional;
			m_primaryFlag = copy.m_primaryFlag;
			m_secondaryFlag = copy.m_secondaryFlag;
			m_tertiaryFlag = copy.m_tertiaryFlag;
		}
	}

	/// <summary>
	/// Its lifeline's classifier keeps the block's text (as the block page adds it).
	/// </summary>
	public override void InitializeClassifier(IClassifier classifier, ElementData data)
	{
		if (data == Source)
			classifier.AddBlockText(Text);
	}
}
