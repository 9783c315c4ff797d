using System.Collections;
using Dalriza.Model.Persistence;

/// <summary>
/// A named set of keyboard shortcuts by command id; a scheme a person made falls back on the base scheme.
/// </summary>
[PersistentType("{3EC269F1-B9E8-4E18-8F50-7A7045A3A7B0}", 0, StoreStructureLayout.Fixed)]
public class KeyboardMappingScheme
{
	[Field("Name", 0)]
	private string name;
	[Field("Shortcuts", 0)]
	private Hashtable shortcuts = new Hashtable();
	[Field("Custom", 0)]
	private bool custom = true;
	private KeyboardMappingScheme baseScheme;

	protected KeyboardMappingScheme()
	{
	}

	public KeyboardMappingScheme(string name)
	{
		this.name = name;
	}

	public string GetName()
	{
		return name;
	}

	/// <summary>Whether a person made the scheme (only those are saved).</summary>
	public bool IsCustom()
	{
		return custom;
	}

	public void SetCustom(bool value)
	{
		custom = value;
	}

	/// <summary>Sets the scheme whose shortcuts a command falls back on when this one has none.</summary>
	public void SetBaseScheme(KeyboardMappingScheme scheme)
	{
		baseScheme = scheme == this ? null : scheme;
	}

	/// <summary>Gets the shortcuts of the command (from the base scheme when this one has none), or null.</summary>
	public ArrayList GetShortcuts(long commandId)
	{
		ArrayList list = (ArrayList)shortcuts[commandId];
		if (list == null && baseScheme != null)
			list = baseScheme.GetShortcuts(commandId);
		return list;
	}

	/// <summary>Adds a shortcut of the command.</summary>
	public void AddShortcut(long commandId, ShortcutKey shortcut)
	{
		ArrayList list = (ArrayList)shortcuts[commandId];
		if (list == null)
		{
			list = new ArrayList();
			shortcuts[commandId] = list;
		}
		list.Add(shortcut);
	}

	/// <summary>Makes sure the command has an entry (an empty list of shortcuts when it had none).</summary>
	public void EnsureCommand(long commandId)
	{
		if (!shortcuts.ContainsKey(commandId))
			shortcuts[commandId] = new ArrayList();
	}
}
