/// <summary>
/// A window or object that commands are routed to.
/// </summary>
public interface CommandHandler
{
	/// <summary>
	/// Handles the command as the code asks; returns whether it was handled.
	/// </summary>
	bool RouteCommand(CommandDefinition command, CommandHandleCode code, object param);
}
