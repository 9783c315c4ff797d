using System;
using System.Collections;
using Dalriza.SDB;
using Dalriza.SDB.Sequence;

/// <summary>
/// Base of the elements in a diagram's body (SequenceBody): actions, messages, blocks, notes,
/// timers. They stand in order; each may refer to header elements (ElementData).
/// </summary>
public abstract class ElementBase : DiagramElement
{
	public static readonly Colour TimerSymbolWidthScale = Colour.Create(0.125, Colour.INCH);
	public static readonly Colour TimerSymbolHeightScale = Colour.Create(0.125, Colour.INCH);

	/// <summary>
	/// The appearance of a body element.
	/// </summary>
	[Serializable]
	public class Appearance2 : AppearanceValues
	{
		public override AppearanceSettings Clone()
		{
			Appearance2 copy = new Appearance2();
			copy.CopyFrom(this);
			return copy;
		}
	}

	protected override AppearanceSettings CreateAppearance()
	{
		return new Appearance2();
	}

	public override bool IsBodyElement
	{
		get {return true;}
	}

	public override string ElementTypeName
	{
		get {return GetType().Name;}
	}

	public virtual ElementLayout Layout
	{
		get {return ElementLayout.Flow;}
	}

	public override bool IsFlowElement
	{
		get {return Layout == ElementLayout.Flow;}
	}

	/// <summary>
	/// An element is complete when every header element it refers to is in its diagram.
	/// </summary>
	public virtual bool IsComplete
	{
		get {return true;}
	}

	/// <summary>
	/// True when the element refers to the header element.
	/// </summary>
	public virtual bool IsRelated(ElementData data)
	{
		return false;
	}

	/// <summary>
	/// Adds the elements that must go when the header element goes (beyond this one).
	/// </summary>
	public virtual void GetRelatedElements(ElementData data, ArrayList related)
	{
		if (SupportsSubElements)
		{
			foreach (ElementBase child in SubElements)
			{
				child.GetRelatedElements(data, related);
				if (child.IsRelated(data) && !related.Contains(child))
					related.Add(child);
			}
		}
	}

	public virtual void InitializeClassifier(IClassifier classifier, ElementData data)
	{
	}

	/// <summary>
	/// Binds an element pasted from another diagram to this body.
	/// </summary>
	public virtual void InitializeForModel(SequenceBody body)
	{
		Parent = body;
	}

	#region Appearance
	public virtual string AppearanceKey
	{
		get {return GetType().Name;}
	}

	public IAppearanceResolver AppearanceResolver
	{
		get
		{
			DocumentInfoBase diagram = Diagram;
			return diagram == null ? null : diagram.AppearanceResolver;
		}
	}

	/// <summary>
	/// Fills in the appearance settings this element leaves to the diagram's styles.
	/// </summary>
	protected virtual void ResolveAppearance(AppearanceValues values)
	{
		if (AppearanceResolver != null && AppearanceKey != null)
			AppearanceResolver.ResolveAppearance(AppearanceKey, values);
	}

	/// <summary>
	/// The element's own appearance completed with the diagram's styles.
	/// </summary>
	public Appearance2 GetResolvedAppearance()
	{
		Appearance2 values = new Appearance2();
		if (HasAppearance)
			values.CopyFrom((AppearanceValues)Appearance);
		ResolveAppearance(values);
		return values;
	}
	#endregion
}
