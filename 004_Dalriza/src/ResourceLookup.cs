using System;
using System.Collections;

/// <summary>
/// The program's resource texts, looked up by key: the view keys that the resource ids name,
/// and texts given with a fallback.
/// </summary>
public static class ResourceLookup
{
	private static readonly Hashtable s_strings = CreateTable();

	private static Hashtable CreateTable()
	{
		Hashtable table = new Hashtable();
		// The views that a text node and a list node create for their text.
		table["TXTND001"] = "DiagramElement";
		table["MRNOD001"] = "ListElement";
		table["MRNOD002"] = "The cell is outside the table.";
		table["MRNOD003"] = "width";
		return table;
	}

	/// <summary>
	/// The text of a resource id, or the id when there is none.
	/// </summary>
	public static string GetString(string id)
	{
		string text = s_strings[id] as string;
		return text != null ? text : id;
	}

	/// <summary>
	/// The text stored under the key, or the fallback text.
	/// </summary>
	public static string Get(string key, string fallback)
	{
		string text = key == null ? null : s_strings[key] as string;
		return text != null ? text : fallback;
	}

	/// <summary>
	/// A key made of a section and a name ("section.name"; the name alone when the section is
	/// empty).
	/// </summary>
	public static string ComposeKey(string section, string name)
	{
		if (section == null || section.Length == 0)
			return name;
		return section + "." + name;
	}
}
