namespace Dalriza.Command
{
	/// <summary>
	/// What happened to the tool that a command event reports.
	/// </summary>
	public enum CommandEventCode
	{
		Click				= 0,
		DoubleClick			= 1,
		KeyDown				= 2,
		KeyPress			= 3,
		KeyUp				= 4,
		ValueChanged		= 5,
		AfterToolActivate	= 6,
		AfterToolDeactivate	= 7,
		BeforeToolDropdown	= 8,
		AfterToolDropdown	= 9,
		AfterToolCloseup	= 10,
	}
}
