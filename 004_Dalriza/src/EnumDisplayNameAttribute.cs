using System;

/// <summary>
/// Names an enum value for display (option pages, combo editors).
/// </summary>
[AttributeUsage(AttributeTargets.Field)]
public class EnumDisplayNameAttribute : Attribute
{
	private string m_name;

	public EnumDisplayNameAttribute(string name)
	{
		m_name = name;
	}

	public string Name
	{
		get {return m_name;}
	}

	/// <summary>
	/// The display name of an enum value, or its plain name when it has none.
	/// </summary>
	public static string GetDisplayName(Enum value)
	{
		System.Reflection.FieldInfo field = value.GetType().GetField(value.ToString());
		if (field != null)
		{
			object[] attributes = field.GetCustomAttributes(typeof(EnumDisplayNameAttribute), false);
			if (attributes.Length > 0)
				return ((EnumDisplayNameAttribute)attributes[0]).Name;
		}
		return value.ToString();
	}
}
