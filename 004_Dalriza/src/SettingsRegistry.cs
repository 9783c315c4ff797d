/// <summary>
/// Holds the application's preferences.
/// </summary>
public static class SettingsRegistry
{
	private static Preferences s_preferences = new Preferences();

	public static Preferences GetPreferences()
	{
		return s_preferences;
	}

	public static void SetPreferences(Preferences preferences)
	{
		s_preferences = preferences == null ? new Preferences() : preferences;
	}
}
