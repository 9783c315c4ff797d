/// <summary>
/// Small text pieces that command descriptions are put together with.
/// </summary>
public class Utilities
{
	private Utilities()
	{
	}

	/// <summary>Goes between the shortcuts of a command's description.</summary>
	public const string Separator = ",";

	/// <summary>Ends a shortcut in a command's description.</summary>
	public const string EndToken = "";
}
