/// <summary>
/// Checks on texts such as paths and labels.
/// </summary>
public static class PathValidator
{
	/// <summary>
	/// True for null, empty or white space only.
	/// </summary>
	public static bool StringIsBlank(string text)
	{
		return text == null || text.Trim().Length == 0;
	}

	public static bool IsEmpty(string text)
	{
		return text == null || text.Length == 0;
	}
}
