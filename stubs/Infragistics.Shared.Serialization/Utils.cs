// Stand-in for the control suite's shared library (Infragistics.Shared.Serialization): the
// helpers the grid's GetObjectData and deserializing constructors use to write and read one
// property of a layout (saving/loading a layout through the binary and SOAP formatters).
using System;
using System.ComponentModel;
using System.Globalization;
using System.Runtime.Serialization;

namespace Infragistics.Shared.Serialization
{
	public static partial class Utils
	{
		/// <summary>Adds the value under the name. An enumeration value is written as its number (the
		/// SOAP formatter under Mono reads enumeration values back as their first member; numbers it
		/// keeps), which DeserializeProperty turns back into the enumeration.</summary>
		public static void SerializeProperty(SerializationInfo info, string name, object value)
		{
			Enum e = value as Enum;
			if (e != null)
				value = Convert.ChangeType(e, Enum.GetUnderlyingType(e.GetType()), CultureInfo.InvariantCulture);
			info.AddValue(name, value);
		}

		/// <summary>Adds a value of any type under the name, when it can be serialized safely
		/// (else nothing is written and the property keeps its default when read back).</summary>
		public static void SerializeObjectProperty(SerializationInfo info, string name, object value)
		{
			if (IsSafelySerializable(value))
				SerializeProperty(info, name, value);
		}

		/// <summary>The entry's value as the given type; the default when it is missing or can't be converted.</summary>
		public static object DeserializeProperty(SerializationEntry entry, Type type, object defaultValue)
		{
			object value = entry.Value;
			if (value == null || value is DBNull && type != typeof(DBNull))
				return defaultValue;
			if (type == null || type == typeof(object) || type.IsInstanceOfType(value))
				return value;
			try
			{
				if (type.IsEnum)
				{
					string text = value as string;
					if (text != null)
						return Enum.Parse(type, text, true);
					return Enum.ToObject(type, value);
				}
				string s = value as string;
				if (s != null)
				{
					TypeConverter converter = TypeDescriptor.GetConverter(type);
					if (converter != null && converter.CanConvertFrom(typeof(string)))
						return converter.ConvertFromInvariantString(s);
				}
				if (value is IConvertible && typeof(IConvertible).IsAssignableFrom(type))
					return Convert.ChangeType(value, type, CultureInfo.InvariantCulture);
			}
			catch (Exception)
			{
			}
			return defaultValue;
		}

		/// <summary>The entry's value as it was written by SerializeObjectProperty.</summary>
		public static object DeserializeObjectProperty(SerializationEntry entry)
		{
			return entry.Value;
		}

		/// <summary>True when the value (or Nothing) can go through a formatter.</summary>
		public static bool IsSafelySerializable(object value)
		{
			if (value == null)
				return true;
			Type type = value.GetType();
			return type.IsSerializable || value is ISerializable;
		}
	}
}
