using System.Collections;
using System.Windows.Forms;

/// <summary>
/// Finds the shortcuts (and their commands) that a key typed in a command context matches.
/// </summary>
public class ChordMatcher
{
	private ArrayList shortcuts = new ArrayList();
	private Hashtable commands = new Hashtable();

	/// <summary>Forgets every shortcut.</summary>
	public void Clear()
	{
		shortcuts.Clear();
		commands.Clear();
	}

	/// <summary>Adds a shortcut of the command.</summary>
	public void Add(CommandDefinition command, ShortcutKey shortcut)
	{
		shortcuts.Add(shortcut);
		commands[shortcut] = command;
	}

	/// <summary>Gets the shortcuts whose first key is the given key with the given modifiers, in the given context.</summary>
	public ArrayList FindMatches(int keyCode, Keys modifiers, ActionNode context)
	{
		ArrayList matches = new ArrayList();
		foreach (ShortcutKey shortcut in shortcuts)
		{
			bool equivalent;
			if (shortcut.MatchesWithScope(keyCode, modifiers, context, out equivalent))
				matches.Add(shortcut);
		}
		return matches;
	}

	/// <summary>Gets the command of the shortcut.</summary>
	public CommandDefinition GetCommand(ShortcutKey shortcut)
	{
		return (CommandDefinition)commands[shortcut];
	}
}
