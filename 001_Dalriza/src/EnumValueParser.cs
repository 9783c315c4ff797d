using System;

/// <summary>
/// Turns the name of an enumeration value back into the value.
/// </summary>
public class EnumValueParser
{
	private EnumValueParser()
	{
	}

	/// <summary>
	/// Parses the text as a value of the given enumeration; raises ArgumentException when it names none.
	/// </summary>
	public static object Parse(Type enumType, string text)
	{
		return Parse(enumType, text, false);
	}

	/// <summary>
	/// Parses the text as a value of the given enumeration, ignoring case if asked; raises ArgumentException when it names none.
	/// </summary>
	public static object Parse(Type enumType, string text, bool ignoreCase)
	{
		return Enum.Parse(enumType, text, ignoreCase);
	}
}
