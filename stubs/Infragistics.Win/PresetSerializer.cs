// Stand-in for the control suite's Windows Forms base library (Infragistics.Win): presets, a set
// of property values read from a file (XML: <Preset><Property Name=".." Value=".."/></Preset>, or a
// binary-serialized table of names and values) and applied to a control's preset properties.
using System;
using System.Collections;
using System.ComponentModel;
using System.IO;
using System.Runtime.Serialization.Formatters.Binary;
using System.Xml;

namespace Infragistics.Win
{
	public partial class PresetSerializer
	{
		private readonly Hashtable values;

		private PresetSerializer(Hashtable values)
		{
			this.values = values ?? new Hashtable();
		}

		public static PresetSerializer FromXml(string fileName)
		{
			Hashtable values = new Hashtable();
			XmlDocument document = new XmlDocument();
			document.Load(fileName);
			foreach (XmlNode node in document.SelectNodes("//Property"))
			{
				XmlAttribute name = node.Attributes["Name"];
				XmlAttribute value = node.Attributes["Value"];
				if (name != null)
					values[name.Value] = value != null ? value.Value : null;
			}
			return new PresetSerializer(values);
		}

		public static PresetSerializer FromBinary(string fileName)
		{
			using (FileStream stream = File.OpenRead(fileName))
				return new PresetSerializer(new BinaryFormatter().Deserialize(stream) as Hashtable);
		}

		/// <summary>Sets the target's preset properties to the values read (texts converted to the
		/// property's type); with clearAllSettings, the preset properties not in the file are reset.</summary>
		public void Apply(ISupportPresets target, bool clearAllSettings)
		{
			if (target == null)
				return;
			PropertyDescriptorCollection properties = TypeDescriptor.GetProperties(target);
			foreach (PresetType type in Enum.GetValues(typeof(PresetType)))
			{
				string[] names = target.GetPresetProperties(type);
				if (names == null)
					continue;
				foreach (string name in names)
				{
					PropertyDescriptor property = properties[name];
					if (property == null || property.IsReadOnly)
						continue;
					if (this.values.ContainsKey(name))
					{
						object value = this.values[name];
						string text = value as string;
						if (text != null && property.PropertyType != typeof(string))
							value = property.Converter.ConvertFromInvariantString(text);
						property.SetValue(target, value);
					}
					else if (clearAllSettings && property.CanResetValue(target))
						property.ResetValue(target);
				}
			}
		}
	}
}
