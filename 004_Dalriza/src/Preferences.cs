using System;
using System.Collections;

/// <summary>
/// The user's preferences: values stored under keys ("Section.Name"). The application keeps
/// one set (SettingsRegistry.GetPreferences) and saves it with its settings.
/// </summary>
public class Preferences
{
	private Hashtable m_values = new Hashtable();
	private bool m_modified;

	public event EventHandler Changed;

	public bool Contains(string key)
	{
		return m_values.ContainsKey(key);
	}

	public object this[string key]
	{
		get {return m_values[key];}
		set {Set(key, value, true);}
	}

	public object Get(string key)
	{
		return m_values[key];
	}

	public string GetString(string key)
	{
		object value = m_values[key];
		return value == null ? string.Empty : value.ToString();
	}

	/// <summary>
	/// The value as a boolean; false when it is missing or not a boolean.
	/// </summary>
	public bool GetBoolean(string key)
	{
		object value = m_values[key];
		if (value is bool)
			return (bool)value;
		bool result;
		return value != null && bool.TryParse(value.ToString(), out result) && result;
	}

	public int GetInt32(string key)
	{
		object value = m_values[key];
		if (value is int)
			return (int)value;
		int result;
		return value != null && int.TryParse(value.ToString(), out result) ? result : 0;
	}

	/// <summary>
	/// Stores a value; notify raises Changed.
	/// </summary>
	public void Set(string key, object value, bool notify)
	{
		m_values[key] = value;
		m_modified = true;
		if (notify && Changed != null)
			Changed(this, EventArgs.Empty);
	}

	public void SetItem(string key, object value)
	{
		Set(key, value, false);
	}

	public void Remove(string key)
	{
		m_values.Remove(key);
		m_modified = true;
	}

	public ICollection Keys
	{
		get {return m_values.Keys;}
	}

	public bool IsModified
	{
		get {return m_modified;}
		set {m_modified = value;}
	}

}
