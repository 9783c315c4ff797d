/// <summary>
/// What a command handler is asked to do with a command.
/// </summary>
public enum CommandHandleCode
{
	/// <summary>Tell whether the command can run.</summary>
	CanExecute	= 0,
	/// <summary>Run the command.</summary>
	Execute		= 1,
	/// <summary>Fill in the command's tool state (enabled, checked, text).</summary>
	UpdateUI	= 2,
	/// <summary>Pass on an event of the command's tool.</summary>
	NotifyEvent	= 3,
}
