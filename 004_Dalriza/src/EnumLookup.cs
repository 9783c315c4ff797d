using System;

/// <summary>
/// Turns names into enum values.
/// </summary>
public static class EnumLookup
{
	/// <summary>
	/// The value of the enum named by the text (case ignored); an unknown name throws
	/// ArgumentException.
	/// </summary>
	public static object ConvertEnum(Type enumType, string name)
	{
		return Enum.Parse(enumType, name, true);
	}
}
