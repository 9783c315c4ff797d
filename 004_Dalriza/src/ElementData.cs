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

	public override void Save(Element2 other)
	{
		base.Save(other);
		ElementData data = other as ElementData;
		if (data != null)
			data.m_classifier = m_classifier;
	}

	public override void Restore(Element2 other)
	{
		base.Restore(other);
		ElementData data = other as ElementData;
		if (data != null)
			m_classifier = data.m_classifier;
	}

	public override string ElementName
	{
		get {return Text;}
	}
}
