using System.Windows.Forms;

/// <summary>
/// Turns three-state check boxes' states into options.
/// </summary>
public static class CheckStateConverter
{
	/// <summary>
	/// Checked is true, Unchecked false, Indeterminate the default value.
	/// </summary>
	public static bool ToBoolean(CheckState state, bool defaultValue)
	{
		switch (state)
		{
			case CheckState.Checked: return true;
			case CheckState.Unchecked: return false;
			default: return defaultValue;
		}
	}

	/// <summary>
	/// Checked is True, Unchecked False, Indeterminate Default.
	/// </summary>
	public static DefaultableBoolean ToDefaultableBoolean(CheckState state)
	{
		switch (state)
		{
			case CheckState.Checked: return DefaultableBoolean.True;
			case CheckState.Unchecked: return DefaultableBoolean.False;
			default: return DefaultableBoolean.Default;
		}
	}
}
