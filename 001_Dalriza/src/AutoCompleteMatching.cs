/// <summary>
/// How the entries of an autocomplete list match the typed text.
/// </summary>
public enum AutoCompleteMatching
{
	/// <summary>Entries that start with the text.</summary>
	StartsWith	= 0,
	/// <summary>Entries that hold the text anywhere.</summary>
	Contains	= 1,
}
