/// <summary>
/// A window with a status line that shows the description of the tool under the mouse.
/// </summary>
public interface IStatusStateManager
{
	void SaveStatusState();
	void RestoreStatusState();
	void CurrentCommandStatusInformation(string shortcutText, CommandDefinition command, ActionNode context);
}
