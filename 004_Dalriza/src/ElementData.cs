using System;
using System.Collections;
using Dalriza.SDB;
using Dalriza.SDB.Sequence;

/// <summary>
/// Base of the elements in a diagram's header: the lifelines that body elements run between.
/// </summary>
public abstract class ElementData : DiagramElement
{
	/// <summary>
	/// The appearance of a header element.
	/// </summary>
	[Serializable]
	public class ElementAppearance : AppearanceValues
	{
		/// <summary>A padding left to the diagram's default.</summary>
		public static readonly Colour Undefined = new Colour(-1, Colour.INCH);
		/// <summary>No size given.</summary>
		public static readonly Colour NoId = new Colour(0, Colour.INCH);

		public override AppearanceSettings Clone()
		{
			ElementAppearance copy = new ElementAppearance();
			copy.CopyFrom(this);
			return copy;
		}
	}

	protected override AppearanceSettings CreateAppearance()
	{
		return new ElementAppearance();
	}

	public override bool IsHeaderElement
	{
		get {return true;}
	}

	public override bool IsFlowElement
	{
		get {return false;}
	}

	public override string ElementTypeName
	{
		get {return GetType().Name;}
	}

	/// <summary>
	/// The classifier the lifeline is an instance of (it keeps the names used with it), or null.
	/// </summary>
	public IClassifier Classifier
	{
		get {return m_classifier;}
		set
		{
			if (value != m_classifier)
			{
				m_classifier = value;
				SetDirty(ModelUpdateEventType.ContentChange);
			}
		}
	}

	private IClassifier m_classifier;
	private string m_name = string.Empty;
	private string m_stereotype = string.Empty;
	private bool m_displayClassifierName = true;
	private bool m_displayText = true;
	private Colour m_leftDistance = ElementAppearance.Undefined;
	private Colour m_rightDistance = ElementAppearance.Undefined;

	/// <summary>
	/// The lifeline's name (its head shows it; its text is the value shown beside).
	/// </summary>
	public string Name
	{
		get {return m_name;}
		set {m_name = value == null ? string.Empty : value; SetDirty(ModelUpdateEventType.ContentChange);}
	}

	public string Stereotype
	{
		get {return m_stereotype;}
		set {m_stereotype = value == null ? string.Empty : value; SetDirty(ModelUpdateEventType.ContentChange);}
	}

	/// <summary>
	/// Whether the head shows the classifier's name.
	/// </summary>
	public bool DisplayClassifierName
	{
		get {return m_displayClassifierName;}
		set {m_displayClassifierName = value; SetDirty(ModelUpdateEventType.ContentChange);}
	}

	/// <summary>
	/// Whether the head shows the lifeline's name.
	/// </summary>
	public bool DisplayText
	{
		get {return m_displayText;}
		set {m_displayText = value; SetDirty(ModelUpdateEventType.ContentChange);}
	}

	/// <summary>
	/// The room kept left of the lifeline (negative: the default).
	/// </summary>
	public Colour LeftDistance
	{
		get {return m_leftDistance;}
		set {m_leftDistance = value; SetDirty(ModelUpdateEventType.StructuralChange);}
	}

	public Colour RightDistance
	{
		get {return m_rightDistance;}
		set {m_rightDistance = value; SetDirty(ModelUpdateEventType.StructuralChange);}
	}

	/// <summary>
	/// Whether a lifeline runs down from the element.
	/// </summary>
	public virtual bool IsLifelined
	{
		get {return true;}
	}

	public override void Save(Element2 other)
	{
		base.Save(other);
		ElementData data = other as ElementData;
		if (data != null)
		{
			data.m_classifier = m_classifier;
			data.m_name = m_name;
			data.m_stereotype = m_stereotype;
			data.m_displayClassifierName = m_displayClassifierName;
			data.m_displayText = m_displayText;
			data.m_leftDistance = m_leftDistance;
			data.m_rightDistance = m_rightDistance;
		}
	}

	public override void Restore(Element2 other)
	{
		base.Restore(other);
		ElementData data = other as ElementData;
		if (data != null)
		{
			m_classifier = data.m_classifier;
			m_name = data.m_name;
			m_stereotype = data.m_stereotype;
			m_displayClassifierName = data.m_displayClassifierName;
			m_displayText = data.m_displayText;
			m_leftDistance = data.m_leftDistance;
			m_rightDistance = data.m_rightDistance;
		}
	}

	public override string ElementName
	{
		get {return m_name;}
	}

	public override string GetElementName()
	{
		return ElementName;
	}
}
