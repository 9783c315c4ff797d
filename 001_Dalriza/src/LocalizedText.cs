/// <summary>
/// Text the application shows, by key; without a table of translations each key shows its default text.
/// </summary>
public class LocalizedText
{
	private LocalizedText()
	{
	}

	/// <summary>Formats the text of the key (its default text) with the arguments.</summary>
	public static string Format(string key, string defaultText, object[] args)
	{
		return string.Format(defaultText, args);
	}
}
