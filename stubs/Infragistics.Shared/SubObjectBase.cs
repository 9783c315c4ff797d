// Stand-in for the control suite's shared library (Infragistics.Shared): the base of every
// sub-object (DisposableObject, SubObjectBase, KeyedSubObjectBase) with its property-change
// notification: a sub-object raises SubObjectPropChanged with a PropChangeInfo that chains the
// change it passes on (Trigger), so that owners up the chain learn which property changed.
using System;
using System.ComponentModel;
using System.IO;
using System.Reflection;
using System.Runtime.Serialization;
using System.Runtime.Serialization.Formatters.Binary;

namespace Infragistics.Shared
{
	public delegate void SubObjectPropChangeEventHandler(PropChangeInfo propChange);

	public delegate void PropertyChangedEventHandler(object sender, PropertyChangedEventArgs e);

	/// <summary>A control's or component's property change, with the chain of sub-object changes that caused it.</summary>
	public partial class PropertyChangedEventArgs : EventArgs
	{
		private readonly PropChangeInfo changeInfo;

		public PropertyChangedEventArgs(PropChangeInfo changeInfo) { this.changeInfo = changeInfo; }

		public PropChangeInfo ChangeInfo { get { return this.changeInfo; } }
	}

	/// <summary>One property change: the object it happened on, the property's id and the change
	/// on a sub-object that caused it, if any.</summary>
	public partial class PropChangeInfo
	{
		private readonly object source;
		private readonly object propId;
		private readonly PropChangeInfo trigger;

		public PropChangeInfo(object source, object propId, PropChangeInfo trigger)
		{
			this.source = source;
			this.propId = propId;
			this.trigger = trigger;
		}

		public object Source { get { return this.source; } }
		public object PropId { get { return this.propId; } }
		public PropChangeInfo Trigger { get { return this.trigger; } }

		/// <summary>The first change in the chain (this one first, then its triggers) with the given id.</summary>
		public PropChangeInfo FindPropId(object propId)
		{
			for (PropChangeInfo info = this; info != null; info = info.trigger)
			{
				if (info.propId != null && info.propId.Equals(propId))
					return info;
			}
			return null;
		}

	}

	[Serializable]
	public abstract partial class DisposableObject : IDisposable
	{
		[NonSerialized]
		private bool disposed;

		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public bool Disposed { get { return this.disposed; } }

		public void Dispose()
		{
			if (this.disposed)
				return;
			this.disposed = true;
			this.OnDispose();
		}

		protected virtual void OnDispose() { }

		/// <summary>True when the type's assembly carries the same public key as this library's.</summary>
		public static bool HasSamePublicKey(Type type)
		{
			byte[] mine = typeof(DisposableObject).Assembly.GetName().GetPublicKeyToken() ?? new byte[0];
			byte[] theirs = type.Assembly.GetName().GetPublicKeyToken() ?? new byte[0];
			if (mine.Length != theirs.Length)
				return false;
			for (int i = 0; i < mine.Length; i++)
			{
				if (mine[i] != theirs[i])
					return false;
			}
			return true;
		}

		/// <summary>A deep copy made by serializing the object and reading it back through the binder.</summary>
		public static object CloneSerializableObject(object obj, SerializationBinder binder)
		{
			if (obj == null)
				return null;
			BinaryFormatter formatter = new BinaryFormatter();
			using (MemoryStream stream = new MemoryStream())
			{
				formatter.Serialize(stream, obj);
				stream.Position = 0;
				if (binder != null)
					formatter.Binder = binder;
				return formatter.Deserialize(stream);
			}
		}

		public static object CloneSerializableObject(object obj)
		{
			return CloneSerializableObject(obj, null);
		}
	}

	[Serializable]
	public abstract partial class SubObjectBase : DisposableObject
	{
		[NonSerialized]
		private SubObjectPropChangeEventHandler subObjectPropChanged;
		[NonSerialized]
		private SubObjectPropChangeEventHandler subObjectPropChangeHandler;
		/// <summary>The storage behind Tag.</summary>
		protected object tagValue;

		public event SubObjectPropChangeEventHandler SubObjectPropChanged
		{
			add { this.subObjectPropChanged = (SubObjectPropChangeEventHandler)Delegate.Combine(this.subObjectPropChanged, value); }
			remove { this.subObjectPropChanged = (SubObjectPropChangeEventHandler)Delegate.Remove(this.subObjectPropChanged, value); }
		}

		/// <summary>The handler to hook to a sub-object's SubObjectPropChanged: it passes the change on
		/// to OnSubObjectPropChanged. The same instance every time, so that it can be unhooked.</summary>
		protected SubObjectPropChangeEventHandler SubObjectPropChangeHandler
		{
			get
			{
				if (this.subObjectPropChangeHandler == null)
					this.subObjectPropChangeHandler = new SubObjectPropChangeEventHandler(this.OnSubObjectPropChanged);
				return this.subObjectPropChangeHandler;
			}
		}

		/// <summary>Called when a sub-object this object listens to has changed.</summary>
		protected virtual void OnSubObjectPropChanged(PropChangeInfo propChange) { }

		/// <summary>Raises SubObjectPropChanged for a change of the given property.</summary>
		protected virtual void NotifyPropChange(Enum propId, PropChangeInfo trigger)
		{
			SubObjectPropChangeEventHandler handler = this.subObjectPropChanged;
			if (handler != null)
				handler(new PropChangeInfo(this, propId, trigger));
		}

		protected void NotifyPropChange(Enum propId)
		{
			this.NotifyPropChange(propId, null);
		}

		[Browsable(false), DefaultValue(null)]
		[TypeConverter(typeof(StringConverter))]
		public object Tag
		{
			get { return this.tagValue; }
			set
			{
				if (this.tagValue != value)
				{
					this.tagValue = value;
					this.NotifyPropChange(SubObjectPropIds.Tag);
				}
			}
		}

		public bool ShouldSerializeTag()
		{
			return this.tagValue != null;
		}

		/// <summary>Writes the tag as the "Tag" entry when it can be serialized.</summary>
		protected void SerializeTag(SerializationInfo info)
		{
			if (this.tagValue != null && Serialization.Utils.IsSafelySerializable(this.tagValue))
				info.AddValue("Tag", this.tagValue);
		}

		/// <summary>Reads the tag back from its "Tag" entry.</summary>
		protected void DeserializeTag(SerializationEntry entry)
		{
			this.tagValue = entry.Value;
		}

		/// <summary>Takes the tag over from another sub-object.</summary>
		protected void InitializeFrom(SubObjectBase source)
		{
			if (source != null)
				this.tagValue = source.tagValue;
		}
	}

	/// <summary>The ids of the changes SubObjectBase itself reports.</summary>
	public enum SubObjectPropIds
	{
		Tag = -1,
		Key = -2,
	}

	/// <summary>A sub-object with a key, by which the keyed collections it belongs to find it.</summary>
	[Serializable]
	public abstract partial class KeyedSubObjectBase : SubObjectBase
	{
		private string key;
		[NonSerialized]
		private KeyedSubObjectsCollectionBase primaryCollection;

		protected KeyedSubObjectBase() : this(null) { }

		protected KeyedSubObjectBase(string key)
		{
			this.key = key ?? string.Empty;
		}

		[DefaultValue("")]
		public virtual string Key
		{
			get { return this.key; }
			set
			{
				string newKey = value ?? string.Empty;
				if (newKey == this.key)
					return;
				this.key = newKey;
				this.NotifyPropChange(SubObjectPropIds.Key);
			}
		}

		public virtual bool ShouldSerializeKey()
		{
			return !string.IsNullOrEmpty(this.key);
		}

		public virtual void ResetKey()
		{
			this.Key = string.Empty;
		}

		/// <summary>The keyed collection that owns this object, if any.</summary>
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public KeyedSubObjectsCollectionBase PrimaryCollection
		{
			get { return this.primaryCollection; }
		}

		internal void SetPrimaryCollection(KeyedSubObjectsCollectionBase collection)
		{
			if (this.primaryCollection == null || collection == null)
				this.primaryCollection = collection;
		}

		/// <summary>Forgets any cached form of the key (the key is compared afresh).</summary>
		protected void ResetInternedKey() { }

		public override string ToString()
		{
			return this.Key;
		}
	}
}
