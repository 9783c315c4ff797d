using System.Collections;

/// <summary>
/// Small list and text helpers.
/// </summary>
public static class Utility
{
	public static bool IsNullOrEmpty(string text)
	{
		return text == null || text.Length == 0;
	}

	/// <summary>
	/// Exchanges two items of a list.
	/// </summary>
	public static void Swap(IList list, int first, int second)
	{
		object item = list[first];
		list[first] = list[second];
		list[second] = item;
	}
}
