/// <summary>
/// Stands in for the program's string decoding, which the first commit calls but does not hold: it hands each
/// hidden string back as it is.
/// </summary>
public static class StringDecoder
{
	/// <summary>Returns the given text unchanged.</summary>
	public static string DecodeString(string text)
	{
		return text;
	}
}
