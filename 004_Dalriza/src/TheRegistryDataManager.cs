using System;
using System.Globalization;
using System.IO;
using System.Runtime.Serialization.Formatters.Binary;
using Microsoft.Win32;

/// <summary>
/// The application's settings, kept as named values under one key of the current user's registry
/// (Mono keeps the registry in files under the user's home). Plain values are stored as text,
/// other objects (the recent files list) serialized as binary values.
/// </summary>
public class TheRegistryDataManager
{
	private string m_keyPath;

	public TheRegistryDataManager(string keyPath)
	{
		m_keyPath = keyPath;
	}

	public string KeyPath
	{
		get
		{
			return m_keyPath;
		}
	}

	public bool IsValidValue(string name)
	{
		return GetRawValue(name) != null;
	}

	public void SetValue(string name, object value)
	{
		using (RegistryKey key = Registry.CurrentUser.CreateSubKey(m_keyPath))
		{
			if ((value is string) || (value is bool) || (value is int) || (value is float))
			{
				key.SetValue(name, Convert.ToString(value, CultureInfo.InvariantCulture));
			}
			else
			{
				using (MemoryStream stream = new MemoryStream())
				{
					new BinaryFormatter().Serialize(stream, value);
					key.SetValue(name, stream.ToArray());
				}
			}
		}
	}

	public string GetStringValue(string name)
	{
		object value = GetRawValue(name);
		return value == null ? null : Convert.ToString(value, CultureInfo.InvariantCulture);
	}

	public bool GetBooleanValue(string name)
	{
		string value = GetStringValue(name);
		return value != null && bool.Parse(value);
	}

	public int GetIntValue(string name)
	{
		string value = GetStringValue(name);
		return value == null ? 0 : int.Parse(value, CultureInfo.InvariantCulture);
	}

	public float GetFloatValue(string name)
	{
		string value = GetStringValue(name);
		return value == null ? 0f : float.Parse(value, CultureInfo.InvariantCulture);
	}

	/// <summary>
	/// An object stored by SetValue; null when the value is missing.
	/// </summary>
	public object GetObjectValue(string name)
	{
		byte[] data = GetRawValue(name) as byte[];
		if (data == null)
		{
			return null;
		}

		using (MemoryStream stream = new MemoryStream(data))
		{
			return new BinaryFormatter().Deserialize(stream);
		}
	}

	private object GetRawValue(string name)
	{
		using (RegistryKey key = Registry.CurrentUser.OpenSubKey(m_keyPath))
		{
			return key == null ? null : key.GetValue(name);
		}
	}
}
