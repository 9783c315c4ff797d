// Stands in for the control suite's shared base (Infragistics.Shared): only the members that the tabbed
// MDI manager (002) calls. The grid worktree owns this namespace; these parts are partial so that they merge.
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing.Design;
using System.Runtime.Serialization;

namespace Infragistics.Shared
{
	/// <summary>A component that carries a licence of the suite.</summary>
	public partial interface IUltraLicensedComponent
	{
		UltraLicense License { get; }
	}

	/// <summary>The licence a component was granted (the tabbed MDI manager holds none).</summary>
	public partial class UltraLicense
	{
	}

	/// <summary>Describes a property change of an object and the change that caused it.</summary>
	public partial class PropChangeInfo
	{
		private object source;
		private object propId;
		private PropChangeInfo trigger;

		public PropChangeInfo( object source, object propId, PropChangeInfo trigger )
		{
			this.source = source;
			this.propId = propId;
			this.trigger = trigger;
		}

		public object Source { get { return this.source; } }
		public object PropId { get { return this.propId; } }
		public PropChangeInfo Trigger { get { return this.trigger; } }

		/// <summary>Returns the change in this chain (this one first) whose property id is propId, or null.</summary>
		public PropChangeInfo FindPropId( object propId )
		{
			for ( PropChangeInfo info = this; info != null; info = info.trigger )
			{
				if ( object.Equals( info.propId, propId ) )
					return info;
			}
			return null;
		}
	}

	/// <summary>Raised when a property of a sub object changes.</summary>
	public delegate void SubObjectPropChangeEventHandler( PropChangeInfo propChange );

	/// <summary>Event data of a component's PropertyChanged event.</summary>
	public partial class PropertyChangedEventArgs : EventArgs
	{
		private PropChangeInfo changeInfo;

		public PropertyChangedEventArgs( PropChangeInfo changeInfo )
		{
			this.changeInfo = changeInfo;
		}

		public PropChangeInfo ChangeInfo { get { return this.changeInfo; } }
	}

	/// <summary>The design-time editor of a component's About property.</summary>
	public partial class AboutDialogEditor : UITypeEditor
	{
	}
}

namespace Infragistics.Shared.Serialization
{
	/// <summary>
	/// Carries the serialized properties of an object as name/value pairs. Serialized, it writes each pair;
	/// deserialized, its Dictionary maps each name to the SerializationEntry that was read.
	/// </summary>
	[Serializable]
	public partial class ObjectStreamer : ISerializable
	{
		private const string AssemblyNameKey = "ObjectStreamer.AssemblyName";

		private string assemblyName;
		private Hashtable dictionary;

		public ObjectStreamer( string assemblyName, int capacity )
		{
			this.assemblyName = assemblyName;
			this.dictionary = new Hashtable( capacity );
		}

		protected ObjectStreamer( SerializationInfo info, StreamingContext context )
		{
			this.dictionary = new Hashtable( info.MemberCount );

			foreach ( SerializationEntry entry in info )
			{
				if ( entry.Name == AssemblyNameKey )
					this.assemblyName = entry.Value as string;
				else
					this.dictionary[ entry.Name ] = entry;
			}
		}

		/// <summary>Name of the assembly whose object wrote the properties.</summary>
		public string AssemblyName { get { return this.assemblyName; } }

		public IDictionary Dictionary { get { return this.dictionary; } }

		public virtual void GetObjectData( SerializationInfo info, StreamingContext context )
		{
			info.AddValue( AssemblyNameKey, this.assemblyName );

			foreach ( DictionaryEntry entry in this.dictionary )
			{
				object value = entry.Value is SerializationEntry ? ( (SerializationEntry)entry.Value ).Value : entry.Value;
				info.AddValue( (string)entry.Key, value );
			}
		}
	}

	/// <summary>Helpers for reading serialized properties.</summary>
	public static partial class Utils
	{
		/// <summary>
		/// Returns the entry's value as the given type: the value itself when it is one, an enum parsed from
		/// its name, or a converted value; the default value when the entry holds nothing usable.
		/// </summary>
		public static object DeserializeProperty( SerializationEntry entry, Type type, object defaultValue )
		{
			object value = entry.Value;

			if ( value == null )
				return defaultValue;

			if ( type.IsInstanceOfType( value ) )
				return value;

			try
			{
				if ( type.IsEnum )
				{
					if ( value is string )
						return Enum.Parse( type, (string)value );

					return Enum.ToObject( type, value );
				}

				TypeConverter converter = TypeDescriptor.GetConverter( type );
				if ( value is string && converter.CanConvertFrom( typeof( string ) ) )
					return converter.ConvertFromInvariantString( (string)value );

				return Convert.ChangeType( value, type, System.Globalization.CultureInfo.InvariantCulture );
			}
			catch ( Exception )
			{
				return defaultValue;
			}
		}
	}
}
