/// <summary>
/// The program's hidden strings are handed to StringDecoder as they are.
/// </summary>
public static class Resources
{
	public static string Decode(string text)
	{
		return StringDecoder.DecodeString(text);
	}

	public static string GetString(string text)
	{
		return StringDecoder.DecodeString(text);
	}
}
