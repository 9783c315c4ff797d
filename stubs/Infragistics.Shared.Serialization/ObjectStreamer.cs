// Stand-in for the control suite's shared library (Infragistics.Shared.Serialization): the
// property bag a component writes its settings into (ObjectStreamer) and the code-DOM
// serializer hooks of the designer (ICodeDomSerializable, CodeDomSerializationInfo,
// UltraCodeDomSerializer, which serializes as the framework's component serializer does).
using System;
using System.Collections;
using System.ComponentModel.Design.Serialization;

namespace Infragistics.Shared.Serialization
{
	/// <summary>Collects a component's settings by name, with the name of the assembly that wrote them.
	/// Written, it stores each setting; read back, its Dictionary holds each setting's SerializationEntry.</summary>
	[Serializable]
	public partial class ObjectStreamer : System.Runtime.Serialization.ISerializable
	{
		private const string AssemblyNameEntry = "ObjectStreamer.AssemblyName";

		private readonly string assemblyName;
		private readonly Hashtable dictionary;

		public ObjectStreamer(string assemblyName, int capacity)
		{
			this.assemblyName = assemblyName;
			this.dictionary = new Hashtable(Math.Max(0, capacity));
		}

		protected ObjectStreamer(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
		{
			this.dictionary = new Hashtable(info.MemberCount);
			foreach (System.Runtime.Serialization.SerializationEntry entry in info)
			{
				if (entry.Name == AssemblyNameEntry)
					this.assemblyName = entry.Value as string;
				else
					this.dictionary[entry.Name] = entry;
			}
		}

		public string AssemblyName { get { return this.assemblyName; } }

		public IDictionary Dictionary { get { return this.dictionary; } }

		public virtual void GetObjectData(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
		{
			info.AddValue(AssemblyNameEntry, this.assemblyName);
			foreach (DictionaryEntry entry in this.dictionary)
			{
				object value = entry.Value is System.Runtime.Serialization.SerializationEntry ? ((System.Runtime.Serialization.SerializationEntry)entry.Value).Value : entry.Value;
				info.AddValue((string)entry.Key, value);
			}
		}
	}

	public partial class CodeDomSerializationInfo
	{
		private readonly IDesignerSerializationManager manager;
		private readonly object value;

		public CodeDomSerializationInfo(IDesignerSerializationManager manager, object value)
		{
			this.manager = manager;
			this.value = value;
		}

		public IDesignerSerializationManager Manager { get { return this.manager; } }
		public object Value { get { return this.value; } }
	}

	/// <summary>A component told before and after the designer writes it as code.</summary>
	public partial interface ICodeDomSerializable
	{
		void BeforeSerialize(CodeDomSerializationInfo serializationInfo);
		void AfterSerialize(CodeDomSerializationInfo serializationInfo);
		void AfterDeserialize(IDesignerSerializationManager manager);
	}

	/// <summary>Writes a component as code like the framework's serializer, telling it before and after.</summary>
	public partial class UltraCodeDomSerializer : CodeDomSerializer
	{
		private CodeDomSerializer BaseSerializer(IDesignerSerializationManager manager)
		{
			return (CodeDomSerializer)manager.GetSerializer(typeof(System.ComponentModel.Component), typeof(CodeDomSerializer));
		}

		public override object Serialize(IDesignerSerializationManager manager, object value)
		{
			ICodeDomSerializable serializable = value as ICodeDomSerializable;
			CodeDomSerializationInfo info = new CodeDomSerializationInfo(manager, value);
			if (serializable != null)
				serializable.BeforeSerialize(info);
			object result = this.BaseSerializer(manager).Serialize(manager, value);
			if (serializable != null)
				serializable.AfterSerialize(info);
			return result;
		}

		public override object Deserialize(IDesignerSerializationManager manager, object codeObject)
		{
			object result = this.BaseSerializer(manager).Deserialize(manager, codeObject);
			ICodeDomSerializable serializable = result as ICodeDomSerializable;
			if (serializable != null)
				serializable.AfterDeserialize(manager);
			return result;
		}
	}
}
