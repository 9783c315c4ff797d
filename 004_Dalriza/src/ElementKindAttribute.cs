using System;

/// <summary>
/// The numeric kind of a model element class (ClassNameLookup names kinds 1 to 28).
/// </summary>
[AttributeUsage(AttributeTargets.Class, Inherited = false)]
public class ElementKindAttribute : Attribute
{
	private int m_kind;

	public ElementKindAttribute(int kind)
	{
		m_kind = kind;
	}

	public int Kind
	{
		get {return m_kind;}
	}

	/// <summary>
	/// The kind of a type, or 0 when it declares none.
	/// </summary>
	public static int GetKind(Type type)
	{
		object[] attributes = type.GetCustomAttributes(typeof(ElementKindAttribute), false);
		return attributes.Length > 0 ? ((ElementKindAttribute)attributes[0]).Kind : 0;
	}
}
