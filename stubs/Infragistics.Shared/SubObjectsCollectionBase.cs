// Stand-in for the control suite's shared library (Infragistics.Shared): the collections of
// sub-objects (SubObjectsCollectionBase, KeyedSubObjectsCollectionBase with lookup by key,
// case-insensitive as the suite's keys are) and the enumerator base the grid's enumerators
// derive from.
using System;
using System.Collections;
using System.ComponentModel;

namespace Infragistics.Shared
{
	[Serializable]
	public abstract partial class SubObjectsCollectionBase : SubObjectBase, IList
	{
		private ArrayList list;

		/// <summary>The items, in order.</summary>
		protected ArrayList List
		{
			get
			{
				if (this.list == null)
					this.list = new ArrayList(Math.Max(0, this.InitialCapacity));
				return this.list;
			}
		}

		protected virtual int InitialCapacity { get { return 5; } }

		[Browsable(false)]
		public virtual bool IsReadOnly { get { return true; } }

		[Browsable(false)]
		public virtual int Count { get { return this.list == null ? 0 : this.list.Count; } }

		public virtual object GetItem(int index)
		{
			return this.List[index];
		}

		public virtual int IndexOf(object obj)
		{
			return this.list == null ? -1 : this.list.IndexOf(obj);
		}

		public bool Contains(object obj)
		{
			return this.IndexOf(obj) >= 0;
		}

		/// <summary>An empty array of the collection's item type; the grid's collections override it.</summary>
		protected virtual object[] CreateArray()
		{
			return new object[this.Count];
		}

		/// <summary>The items as an array of the item type (see CreateArray).</summary>
		public object[] All
		{
			get
			{
				object[] array = this.CreateArray();
				this.CopyTo(array, 0);
				return array;
			}
		}

		protected virtual int InternalAdd(object obj)
		{
			return this.List.Add(obj);
		}

		protected virtual void InternalInsert(int index, object obj)
		{
			this.List.Insert(index, obj);
		}

		protected virtual void InternalRemove(object obj)
		{
			this.List.Remove(obj);
		}

		protected virtual void InternalRemove(int index)
		{
			this.List.RemoveAt(index);
		}

		protected void InternalRemoveAt(int index)
		{
			this.InternalRemove(index);
		}

		protected virtual void InternalClear()
		{
			if (this.list != null)
				this.list.Clear();
		}

		public void CopyTo(Array array, int index)
		{
			for (int i = 0; i < this.Count; i++)
				array.SetValue(this.GetItem(i), index + i);
		}

		public IEnumerator GetEnumerator()
		{
			return new SubObjectsCollectionEnumerator(this);
		}

		bool ICollection.IsSynchronized { get { return false; } }
		object ICollection.SyncRoot { get { return this; } }
		int ICollection.Count { get { return this.Count; } }
		bool IList.IsFixedSize { get { return false; } }
		bool IList.IsReadOnly { get { return this.IsReadOnly; } }
		int IList.IndexOf(object value) { return this.IndexOf(value); }
		bool IList.Contains(object value) { return this.Contains(value); }

		object IList.this[int index]
		{
			get { return this.GetItem(index); }
			set { throw new NotSupportedException(); }
		}

		int IList.Add(object value) { throw new NotSupportedException(); }
		void IList.Insert(int index, object value) { throw new NotSupportedException(); }
		void IList.Remove(object value) { throw new NotSupportedException(); }
		void IList.RemoveAt(int index) { throw new NotSupportedException(); }
		void IList.Clear() { throw new NotSupportedException(); }

		private sealed partial class SubObjectsCollectionEnumerator : IEnumerator
		{
			private readonly SubObjectsCollectionBase collection;
			private int index = -1;

			public SubObjectsCollectionEnumerator(SubObjectsCollectionBase collection) { this.collection = collection; }

			public object Current { get { return this.collection.GetItem(this.index); } }

			public bool MoveNext()
			{
				this.index++;
				return this.index < this.collection.Count;
			}

			public void Reset() { this.index = -1; }
		}
	}

	/// <summary>A collection of keyed sub-objects: items are found by key as well as by index.</summary>
	[Serializable]
	public abstract partial class KeyedSubObjectsCollectionBase : SubObjectsCollectionBase
	{
		protected virtual bool AllowDuplicateKeys { get { return false; } }

		protected virtual bool AllowEmptyKeys { get { return true; } }

		/// <summary>The index of the item with the given key (compared ignoring case), or -1.</summary>
		public virtual int IndexOf(string key)
		{
			if (string.IsNullOrEmpty(key))
				return -1;
			for (int i = 0; i < this.Count; i++)
			{
				KeyedSubObjectBase item = this.GetItem(i) as KeyedSubObjectBase;
				if (item != null && string.Equals(item.Key, key, StringComparison.OrdinalIgnoreCase))
					return i;
			}
			return -1;
		}

		public override int IndexOf(object obj)
		{
			string key = obj as string;
			if (key != null)
				return this.IndexOf(key);
			return base.IndexOf(obj);
		}

		/// <summary>True when an item with the given key is in the collection.</summary>
		public bool Exists(string key)
		{
			return this.IndexOf(key) >= 0;
		}

		/// <summary>The item with the given key; an unknown key throws.</summary>
		public virtual object GetItem(string key)
		{
			int index = this.IndexOf(key);
			if (index < 0)
				throw new ArgumentException("Key not found: " + key, "key");
			return this.GetItem(index);
		}

		/// <summary>Throws when an item with the given key is already in the collection.</summary>
		public void ValidateKeyDoesNotExist(string key)
		{
			if (!this.AllowDuplicateKeys && !string.IsNullOrEmpty(key) && this.Exists(key))
				throw new ArgumentException("Key already exists: " + key, "key");
		}

		protected override int InternalAdd(object obj)
		{
			KeyedSubObjectBase item = obj as KeyedSubObjectBase;
			if (item != null)
				item.SetPrimaryCollection(this);
			return base.InternalAdd(obj);
		}

		protected override void InternalInsert(int index, object obj)
		{
			KeyedSubObjectBase item = obj as KeyedSubObjectBase;
			if (item != null)
				item.SetPrimaryCollection(this);
			base.InternalInsert(index, obj);
		}

		protected override void InternalRemove(object obj)
		{
			KeyedSubObjectBase item = obj as KeyedSubObjectBase;
			if (item != null && item.PrimaryCollection == this)
				item.SetPrimaryCollection(null);
			base.InternalRemove(obj);
		}

		protected override void InternalRemove(int index)
		{
			KeyedSubObjectBase item = this.GetItem(index) as KeyedSubObjectBase;
			if (item != null && item.PrimaryCollection == this)
				item.SetPrimaryCollection(null);
			base.InternalRemove(index);
		}

		[System.Runtime.Serialization.OnDeserialized]
		private void OnKeyedCollectionDeserialized(System.Runtime.Serialization.StreamingContext context)
		{
			for (int i = 0; i < this.Count; i++)
			{
				KeyedSubObjectBase item = this.GetItem(i) as KeyedSubObjectBase;
				if (item != null)
					item.SetPrimaryCollection(this);
			}
		}

		protected override void InternalClear()
		{
			for (int i = 0; i < this.Count; i++)
			{
				KeyedSubObjectBase item = this.GetItem(i) as KeyedSubObjectBase;
				if (item != null && item.PrimaryCollection == this)
					item.SetPrimaryCollection(null);
			}
			base.InternalClear();
		}
	}

	/// <summary>An enumerator over a collection, by index; the grid's typed enumerators derive from it.</summary>
	public partial class DisposableObjectEnumeratorBase : IEnumerator, IDisposable
	{
		private readonly IEnumerable collection;
		private IEnumerator inner;

		public DisposableObjectEnumeratorBase(IEnumerable collection)
		{
			this.collection = collection;
		}

		private IEnumerator Inner
		{
			get
			{
				if (this.inner == null)
				{
					SubObjectsCollectionBase subObjects = this.collection as SubObjectsCollectionBase;
					this.inner = subObjects != null ? subObjects.GetEnumerator() : this.collection.GetEnumerator();
				}
				return this.inner;
			}
		}

		public object Current { get { return this.Inner.Current; } }

		public bool MoveNext() { return this.Inner.MoveNext(); }

		public void Reset() { this.inner = null; }

		public void Dispose() { this.inner = null; }
	}
}
