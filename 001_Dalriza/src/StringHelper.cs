using System;
using System.Windows.Forms;

/// <summary>
/// Small text helpers that the library and the application call.
/// </summary>
public class StringHelper
{
	private StringHelper()
	{
	}

	/// <summary>
	/// Tells whether the text is null or holds only white space.
	/// </summary>
	public static bool IsBlank(string text)
	{
		return text == null || text.Trim().Length == 0;
	}

	/// <summary>
	/// Tells whether the text is null or empty.
	/// </summary>
	public static bool IsEmpty(string text)
	{
		return text == null || text.Length == 0;
	}

	/// <summary>
	/// Finds where the word at the given position starts (moving left) or where the next one starts (moving right).
	/// </summary>
	public static int FindWordBoundary(string text, int position, bool left)
	{
		if (text == null)
			return 0;
		position = Math.Max(0, Math.Min(position, text.Length));
		if (left)
		{
			while (position > 0 && Char.IsWhiteSpace(text[position - 1]))
				position--;
			while (position > 0 && !Char.IsWhiteSpace(text[position - 1]))
				position--;
		}
		else
		{
			while (position < text.Length && !Char.IsWhiteSpace(text[position]))
				position++;
			while (position < text.Length && Char.IsWhiteSpace(text[position]))
				position++;
		}
		return position;
	}

	/// <summary>
	/// Gets the text a menu shows for a shortcut key.
	/// </summary>
	public static string GetKeyDisplayString(Keys key)
	{
		return new KeysConverter().ConvertToString(key);
	}

	/// <summary>
	/// Encodes bytes as base64 text.
	/// </summary>
	public static string ToBase64(byte[] data)
	{
		return Convert.ToBase64String(data);
	}

	/// <summary>
	/// Decodes base64 text; null when the text is no base64.
	/// </summary>
	public static byte[] TryFromBase64(string text)
	{
		try
		{
			return Convert.FromBase64String(text);
		}
		catch (FormatException)
		{
			return null;
		}
	}
}
