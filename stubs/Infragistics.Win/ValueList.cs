// Stand-in for the control suite's Windows Forms base library (Infragistics.Win): value lists
// (IValueList, ValueList, ValueListItem and their collections) with real item lookup: a data
// value finds its display text and a text finds its data value (exact, ignoring case, or by
// prefix), which the grid's drop-downs and cell display rest on.
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Runtime.Serialization;
using System.Windows.Forms;
using Infragistics.Shared;

namespace Infragistics.Win
{
	/// <summary>A list of data values with display texts that an editor shows and picks from.</summary>
	public partial interface IValueList
	{
		event ValueListChangedEventHandler ListChanged;
		bool SortByValue { get; }
		void MoveNextItemPreviousItem(bool previous);
		void Activate(IValueListOwner owner);
		void CloseUp();
		void DeActivate(IValueListOwner owner);
		string GetText(int index);
		void ScrollPageUpPageDown(bool pageUp);
		void MoveFirstItemLastItem(bool last);
		string GetText(object dataValue, ref int index);
		object GetValue(int index);
		object GetValue(string text, ref int index);
		object GetValue(string text, ref int index, int beginAtIndex, bool partial);
		bool IsDroppedDown { get; }
		void ResolveItemAppearance(int itemIndex, ref AppearanceData appData, ref AppearancePropFlags flags);
		int SelectedItemIndex { get; set; }
		int ItemCount { get; }
		bool DropDown(Rectangle editAreaInScreenCoords, int index, string text);
		bool ShouldDisplayText { get; }
		bool ShouldDisplayImage { get; }
	}

	/// <summary>A value list whose items can be hidden (filtered).</summary>
	public partial interface IFilterableValueList
	{
		bool IsItemVisible(int index);
	}

	/// <summary>The editor a value list is dropped down for.</summary>
	public partial interface IValueListOwner
	{
		Control Control { get; }
		Control EditControl { get; }
		void OnSelectedItemChanged();
		void OnCloseUp();
		void OnSelectionChangeCommitted();
	}

	public delegate void ValueListChangedEventHandler(object sender, ValueListChangedEventArgs e);

	public enum ValueListChangeType { ItemAdded, ItemRemoved, ItemChanged, Reset }

	public partial class ValueListChangedEventArgs : EventArgs
	{
		private readonly ValueListChangeType changeType;
		private readonly int index;

		public ValueListChangedEventArgs() : this(ValueListChangeType.Reset, -1) { }

		public ValueListChangedEventArgs(ValueListChangeType changeType, int index)
		{
			this.changeType = changeType;
			this.index = index;
		}

		public ValueListChangeType ChangeType { get { return this.changeType; } }
		public int Index { get { return this.index; } }
	}

	/// <summary>Something that holds value lists (the grid's layout, a column).</summary>
	public partial interface IValueListsCollectionProvider
	{
		Control Control { get; }
		ValueListsCollection ValueLists { get; }
	}

	/// <summary>Something that hands out an image list.</summary>
	public partial interface IImageListProvider
	{
		ImageList ImageList { get; }
	}

	/// <summary>Something whose properties presets can set.</summary>
	public partial interface ISupportPresets
	{
		string[] GetPresetProperties(PresetType presetType);
		string GetPresetTargetTypeName();
	}

	/// <summary>A type converter that offers the value lists of a provider.</summary>
	public partial class IValueListTypeConverter : TypeConverter
	{
		public override bool GetStandardValuesSupported(ITypeDescriptorContext context) { return true; }

		public override StandardValuesCollection GetStandardValues(ITypeDescriptorContext context)
		{
			ArrayList values = new ArrayList();
			values.Add(null);
			IValueListsCollectionProvider provider = context != null ? context.Instance as IValueListsCollectionProvider : null;
			if (provider != null && provider.ValueLists != null)
			{
				foreach (ValueList list in provider.ValueLists)
					values.Add(list);
			}
			return new StandardValuesCollection(values);
		}

		public override bool CanConvertTo(ITypeDescriptorContext context, Type destinationType)
		{
			return destinationType == typeof(string) || base.CanConvertTo(context, destinationType);
		}

		public override object ConvertTo(ITypeDescriptorContext context, System.Globalization.CultureInfo culture, object value, Type destinationType)
		{
			if (destinationType == typeof(string))
			{
				ValueList list = value as ValueList;
				return list != null ? list.Key : "(none)";
			}
			return base.ConvertTo(context, culture, value, destinationType);
		}
	}

	/// <summary>One entry of a value list: a data value and the text shown for it.</summary>
	[Serializable]
	public partial class ValueListItem : SubObjectBase, ISerializable
	{
		private object dataValue;
		private string displayText;
		private AppearanceHolder appearanceHolder;
		[NonSerialized]
		private ValueList valueList;

		public ValueListItem() { }

		public ValueListItem(object dataValue) : this(dataValue, null) { }

		public ValueListItem(object dataValue, string displayText)
		{
			this.dataValue = dataValue;
			this.displayText = displayText;
		}

		protected ValueListItem(SerializationInfo info, StreamingContext context)
		{
			foreach (SerializationEntry entry in info)
			{
				switch (entry.Name)
				{
					case "DataValue": this.dataValue = entry.Value; break;
					case "DisplayText": this.displayText = entry.Value as string; break;
					case "Appearance": this.appearanceHolder = entry.Value as AppearanceHolder; break;
					case "Tag": this.DeserializeTag(entry); break;
				}
			}
		}

		void ISerializable.GetObjectData(SerializationInfo info, StreamingContext context)
		{
			if (Infragistics.Shared.Serialization.Utils.IsSafelySerializable(this.dataValue))
				info.AddValue("DataValue", this.dataValue);
			if (this.displayText != null)
				info.AddValue("DisplayText", this.displayText);
			if (this.appearanceHolder != null && this.appearanceHolder.ShouldSerialize())
				info.AddValue("Appearance", this.appearanceHolder);
			this.SerializeTag(info);
		}

		public object DataValue
		{
			get { return this.dataValue; }
			set { this.dataValue = value; this.Changed(); }
		}

		/// <summary>The text shown: the display text, or the data value as text when there is none.</summary>
		public string DisplayText
		{
			get
			{
				if (this.displayText != null)
					return this.displayText;
				return this.dataValue == null || this.dataValue is DBNull ? string.Empty : this.dataValue.ToString();
			}
			set { this.displayText = value; this.Changed(); }
		}

		public bool HasAppearance { get { return this.appearanceHolder != null && this.appearanceHolder.HasAppearance; } }

		public AppearanceBase Appearance
		{
			get
			{
				if (this.appearanceHolder == null)
				{
					this.appearanceHolder = new AppearanceHolder();
					if (this.valueList != null)
						this.appearanceHolder.Collection = this.valueList.AppearancesSource;
				}
				return this.appearanceHolder.Appearance;
			}
			set
			{
				if (this.appearanceHolder == null)
					this.appearanceHolder = new AppearanceHolder();
				this.appearanceHolder.Appearance = value;
			}
		}

		public ValueList ValueList { get { return this.valueList; } }

		internal void SetValueList(ValueList list) { this.valueList = list; }

		private void Changed()
		{
			this.NotifyPropChange(ValueListPropIds.Item);
			if (this.valueList != null)
				this.valueList.OnItemsChanged(ValueListChangeType.ItemChanged, this.valueList.ValueListItems.IndexOf(this));
		}

		public override string ToString()
		{
			return this.DisplayText;
		}
	}

	public enum ValueListPropIds { Item = 1, Items, DisplayStyle, SortStyle, ValueList, ValueLists }

	/// <summary>The items of a value list.</summary>
	[Serializable]
	public partial class ValueListItemsCollection : SubObjectsCollectionBase
	{
		[NonSerialized]
		private ValueList owner;

		public ValueListItemsCollection(ValueList owner) { this.owner = owner; }

		internal void SetOwner(ValueList owner) { this.owner = owner; }

		public override bool IsReadOnly { get { return false; } }

		public ValueListItem this[int index] { get { return (ValueListItem)this.GetItem(index); } }

		public ValueListItem Add(object dataValue, string displayText)
		{
			ValueListItem item = new ValueListItem(dataValue, displayText);
			this.Add(item);
			return item;
		}

		public ValueListItem Add(object dataValue)
		{
			return this.Add(dataValue, null);
		}

		public int Add(ValueListItem item)
		{
			item.SetValueList(this.owner);
			int index = this.InternalAdd(item);
			if (this.owner != null)
				this.owner.OnItemsChanged(ValueListChangeType.ItemAdded, index);
			return index;
		}

		public ValueListItem Insert(int index, object dataValue, string displayText)
		{
			ValueListItem item = new ValueListItem(dataValue, displayText);
			this.Insert(index, item);
			return item;
		}

		public void Insert(int index, ValueListItem item)
		{
			item.SetValueList(this.owner);
			this.InternalInsert(index, item);
			if (this.owner != null)
				this.owner.OnItemsChanged(ValueListChangeType.ItemAdded, index);
		}

		public void Remove(ValueListItem item)
		{
			int index = this.IndexOf(item);
			if (index >= 0)
				this.RemoveAt(index);
		}

		public void RemoveAt(int index)
		{
			this.InternalRemove(index);
			if (this.owner != null)
				this.owner.OnItemsChanged(ValueListChangeType.ItemRemoved, index);
		}

		public void Clear()
		{
			this.InternalClear();
			if (this.owner != null)
				this.owner.OnItemsChanged(ValueListChangeType.Reset, -1);
		}

		public ValueListItem[] ToArray()
		{
			ValueListItem[] items = new ValueListItem[this.Count];
			this.CopyTo(items, 0);
			return items;
		}
	}

	/// <summary>A list of data values with display texts, with lookup both ways.</summary>
	[Serializable]
	public partial class ValueList : KeyedSubObjectBase, IValueList, IFilterableValueList, ISerializable
	{
		private ValueListItemsCollection items;
		private ValueListDisplayStyle displayStyle;
		private ValueListSortStyle sortStyle;
		private int internalID;
		private int contentsVersion;
		private bool scaleItemImage;
		[NonSerialized]
		private int selectedItemIndex = -1;
		[NonSerialized]
		private bool droppedDown;
		[NonSerialized]
		private IValueListOwner activeOwner;
		[NonSerialized]
		private AppearancesCollection appearances;
		[NonSerialized]
		private ValueListChangedEventHandler listChanged;

		public ValueList() { }

		public ValueList(int internalID) { this.internalID = internalID; }

		public ValueList(string key) : base(key) { }

		protected ValueList(SerializationInfo info, StreamingContext context)
		{
			foreach (SerializationEntry entry in info)
			{
				switch (entry.Name)
				{
					case "Key": this.Key = entry.Value as string; break;
					case "InternalID": this.internalID = Convert.ToInt32(entry.Value); break;
					case "DisplayStyle": this.displayStyle = (ValueListDisplayStyle)Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, typeof(ValueListDisplayStyle), this.displayStyle); break;
					case "SortStyle": this.sortStyle = (ValueListSortStyle)Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, typeof(ValueListSortStyle), this.sortStyle); break;
					case "Items": this.loadedItems = entry.Value as ValueListItem[]; break;
					case "Tag": this.DeserializeTag(entry); break;
				}
			}
		}

		[NonSerialized]
		private ValueListItem[] loadedItems;

		[OnDeserialized]
		private void OnValueListDeserialized(StreamingContext context)
		{
			if (this.loadedItems == null)
				return;
			foreach (ValueListItem item in this.loadedItems)
			{
				if (item != null)
					this.ValueListItems.Add(item);
			}
			this.loadedItems = null;
		}

		void ISerializable.GetObjectData(SerializationInfo info, StreamingContext context)
		{
			if (this.ShouldSerializeKey()) info.AddValue("Key", this.Key);
			info.AddValue("InternalID", this.internalID);
			if (this.displayStyle != ValueListDisplayStyle.Default) Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "DisplayStyle", this.displayStyle);
			if (this.sortStyle != ValueListSortStyle.None) Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "SortStyle", this.sortStyle);
			if (this.items != null && this.items.Count > 0) info.AddValue("Items", this.items.ToArray());
			this.SerializeTag(info);
		}

		public event ValueListChangedEventHandler ListChanged
		{
			add { this.listChanged = (ValueListChangedEventHandler)Delegate.Combine(this.listChanged, value); }
			remove { this.listChanged = (ValueListChangedEventHandler)Delegate.Remove(this.listChanged, value); }
		}

		public ValueListItemsCollection ValueListItems
		{
			get
			{
				if (this.items == null)
					this.items = new ValueListItemsCollection(this);
				return this.items;
			}
		}

		/// <summary>The id a layout stores to find the list again.</summary>
		public int InternalID
		{
			get { return this.internalID; }
			set { this.internalID = value; }
		}

		public ValueListDisplayStyle DisplayStyle
		{
			get { return this.displayStyle; }
			set { this.displayStyle = value; this.NotifyPropChange(ValueListPropIds.DisplayStyle); }
		}

		public ValueListSortStyle SortStyle
		{
			get { return this.sortStyle; }
			set
			{
				this.sortStyle = value;
				this.SortItems();
				this.NotifyPropChange(ValueListPropIds.SortStyle);
			}
		}

		public bool ScaleItemImage
		{
			get { return this.scaleItemImage; }
			set { this.scaleItemImage = value; }
		}

		/// <summary>Goes up every time the items change.</summary>
		public int ContentsVersion { get { return this.contentsVersion; } }

		public void BumpContentsVersion()
		{
			this.contentsVersion++;
		}

		internal AppearancesCollection AppearancesSource { get { return this.appearances; } }

		/// <summary>The collection shared appearances come from (given by InitAppearances).</summary>
		public AppearancesCollection Appearances { get { return this.appearances; } }

		/// <summary>Gives the list (and its items' appearance holders) the collection shared appearances come from.</summary>
		public void InitAppearances(AppearancesCollection appearances)
		{
			this.appearances = appearances;
		}

		internal void OnItemsChanged(ValueListChangeType changeType, int index)
		{
			this.contentsVersion++;
			if (this.sortStyle != ValueListSortStyle.None && changeType != ValueListChangeType.ItemRemoved)
				this.SortItems();
			ValueListChangedEventHandler handler = this.listChanged;
			if (handler != null)
				handler(this, new ValueListChangedEventArgs(changeType, index));
			this.NotifyPropChange(ValueListPropIds.Items);
		}

		private void SortItems()
		{
			if (this.items == null || this.sortStyle == ValueListSortStyle.None)
				return;
			ArrayList list = this.items.ItemsList;
			int sign = this.sortStyle == ValueListSortStyle.Descending ? -1 : 1;
			list.Sort(new ItemComparer(sign));
		}

		private sealed partial class ItemComparer : IComparer
		{
			private readonly int sign;

			public ItemComparer(int sign) { this.sign = sign; }

			public int Compare(object x, object y)
			{
				return this.sign * string.Compare(((ValueListItem)x).DisplayText, ((ValueListItem)y).DisplayText, StringComparison.CurrentCultureIgnoreCase);
			}
		}

		#region Lookup

		public int ItemCount { get { return this.items == null ? 0 : this.items.Count; } }

		public bool SortByValue { get { return false; } }

		public string GetText(int index)
		{
			if (index < 0 || index >= this.ItemCount)
				return null;
			return this.items[index].DisplayText;
		}

		public object GetValue(int index)
		{
			if (index < 0 || index >= this.ItemCount)
				return null;
			return this.items[index].DataValue;
		}

		/// <summary>The display text of the first item whose data value equals dataValue; index tells
		/// which item (-1 and the value as text when none does).</summary>
		public string GetText(object dataValue, ref int index)
		{
			index = this.FindByValue(dataValue);
			if (index >= 0)
				return this.items[index].DisplayText;
			return dataValue == null || dataValue is DBNull ? string.Empty : dataValue.ToString();
		}

		/// <summary>The data value of the first item whose text equals text (ignoring case).</summary>
		public object GetValue(string text, ref int index)
		{
			return this.GetValue(text, ref index, 0, false);
		}

		/// <summary>The data value of the first item from beginAtIndex on whose display text equals text
		/// (ignoring case), or begins with it when partial; index is -1 when none does.</summary>
		public object GetValue(string text, ref int index, int beginAtIndex, bool partial)
		{
			index = -1;
			if (text == null)
				return null;
			int count = this.ItemCount;
			for (int i = Math.Max(0, beginAtIndex); i < count; i++)
			{
				string itemText = this.items[i].DisplayText ?? string.Empty;
				bool match = partial
					? itemText.StartsWith(text, StringComparison.CurrentCultureIgnoreCase)
					: string.Equals(itemText, text, StringComparison.CurrentCultureIgnoreCase);
				if (match)
				{
					index = i;
					return this.items[i].DataValue;
				}
			}
			return null;
		}

		/// <summary>The index of the first item whose data value equals the value, comparing across
		/// numeric types and with text for values of other types.</summary>
		private int FindByValue(object dataValue)
		{
			int count = this.ItemCount;
			for (int i = 0; i < count; i++)
			{
				if (ValuesEqual(this.items[i].DataValue, dataValue))
					return i;
			}
			return -1;
		}

		internal static bool ValuesEqual(object a, object b)
		{
			bool aNull = a == null || a is DBNull;
			bool bNull = b == null || b is DBNull;
			if (aNull || bNull)
				return aNull && bNull;
			if (a.Equals(b))
				return true;
			if (a.GetType() != b.GetType())
			{
				if (a is IConvertible && b is IConvertible && !(a is string) && !(b is string))
				{
					try
					{
						return Convert.ToDecimal(a, System.Globalization.CultureInfo.InvariantCulture) == Convert.ToDecimal(b, System.Globalization.CultureInfo.InvariantCulture);
					}
					catch (Exception)
					{
					}
				}
				if (a is Enum || b is Enum)
				{
					try
					{
						return Convert.ToInt64(a, System.Globalization.CultureInfo.InvariantCulture) == Convert.ToInt64(b, System.Globalization.CultureInfo.InvariantCulture);
					}
					catch (Exception)
					{
					}
				}
			}
			return false;
		}

		#endregion

		#region Drop down and selection

		public int SelectedItemIndex
		{
			get { return this.selectedItemIndex; }
			set
			{
				int newIndex = value < -1 || value >= this.ItemCount ? -1 : value;
				if (newIndex == this.selectedItemIndex)
					return;
				this.selectedItemIndex = newIndex;
				if (this.activeOwner != null)
					this.activeOwner.OnSelectedItemChanged();
			}
		}

		public ValueListItem SelectedItem
		{
			get { return this.selectedItemIndex >= 0 ? this.items[this.selectedItemIndex] : null; }
		}

		public bool IsDroppedDown { get { return this.droppedDown; } }

		public bool ShouldDisplayText { get { return this.displayStyle != ValueListDisplayStyle.Picture; } }

		public bool ShouldDisplayImage
		{
			get
			{
				return this.displayStyle == ValueListDisplayStyle.Picture || this.displayStyle == ValueListDisplayStyle.DisplayTextAndPicture
					|| this.displayStyle == ValueListDisplayStyle.DataValueAndPicture || this.displayStyle == ValueListDisplayStyle.Default;
			}
		}

		public void Activate(IValueListOwner owner)
		{
			this.activeOwner = owner;
		}

		public void DeActivate(IValueListOwner owner)
		{
			if (this.activeOwner == owner)
			{
				this.CloseUp();
				this.activeOwner = null;
			}
		}

		public bool DropDown(Rectangle editAreaInScreenCoords, int index, string text)
		{
			if (this.ItemCount == 0)
				return false;
			this.SelectedItemIndex = index;
			this.droppedDown = true;
			return true;
		}

		public void CloseUp()
		{
			if (!this.droppedDown)
				return;
			this.droppedDown = false;
			if (this.activeOwner != null)
				this.activeOwner.OnCloseUp();
		}

		public void MoveNextItemPreviousItem(bool previous)
		{
			int count = this.ItemCount;
			if (count == 0)
				return;
			int index = this.selectedItemIndex + (previous ? -1 : 1);
			this.SelectedItemIndex = Math.Max(0, Math.Min(count - 1, index));
		}

		public void MoveFirstItemLastItem(bool last)
		{
			if (this.ItemCount > 0)
				this.SelectedItemIndex = last ? this.ItemCount - 1 : 0;
		}

		public void ScrollPageUpPageDown(bool pageUp)
		{
			const int page = 8;
			int count = this.ItemCount;
			if (count == 0)
				return;
			int index = this.selectedItemIndex + (pageUp ? -page : page);
			this.SelectedItemIndex = Math.Max(0, Math.Min(count - 1, index));
		}

		/// <summary>A turn of the mouse wheel moves the selection by one item.</summary>
		public void ProcessOnMouseWheel(MouseEventArgs e)
		{
			if (e == null || e.Delta == 0)
				return;
			this.MoveNextItemPreviousItem(e.Delta > 0);
		}

		public void ResolveItemAppearance(int itemIndex, ref AppearanceData appData, ref AppearancePropFlags flags)
		{
			if (itemIndex < 0 || itemIndex >= this.ItemCount)
				return;
			ValueListItem item = this.items[itemIndex];
			if (item.HasAppearance)
				item.Appearance.MergeData(ref appData, ref flags);
		}

		public bool IsItemVisible(int index)
		{
			return index >= 0 && index < this.ItemCount;
		}

		#endregion

		public ValueList Clone()
		{
			ValueList copy = new ValueList(this.Key);
			copy.internalID = this.internalID;
			copy.displayStyle = this.displayStyle;
			copy.sortStyle = this.sortStyle;
			for (int i = 0; i < this.ItemCount; i++)
				copy.ValueListItems.Add(this.items[i].DataValue, this.items[i].DisplayText);
			return copy;
		}
	}

	public partial class ValueListItemsCollection
	{
		internal ArrayList ItemsList { get { return this.List; } }
	}

	/// <summary>The value lists of a layout, by key and by internal id.</summary>
	[Serializable]
	public partial class ValueListsCollection : KeyedSubObjectsCollectionBase, ISerializable
	{
		[NonSerialized]
		private IValueListsCollectionProvider provider;
		[NonSerialized]
		private AppearancesCollection appearances;
		private int lastInternalID;

		public ValueListsCollection() { }

		public ValueListsCollection(IValueListsCollectionProvider provider) { this.provider = provider; }

		public ValueListsCollection(AppearancesCollection appearances) { this.appearances = appearances; }

		/// <summary>Gives every value list the collection's appearances again (after loading).</summary>
		public void InitAppearanceHolders()
		{
			this.InitAppearances(this.appearances);
		}

		[NonSerialized]
		private ArrayList loadedLists;

		protected ValueListsCollection(SerializationInfo info, StreamingContext context)
		{
			this.loadedLists = new ArrayList();
			foreach (SerializationEntry entry in info)
			{
				ValueList list = entry.Value as ValueList;
				if (list != null)
					this.loadedLists.Add(list);
				else if (entry.Name == "Tag")
					this.DeserializeTag(entry);
			}
		}

		[OnDeserialized]
		private void OnValueListsDeserialized(StreamingContext context)
		{
			if (this.loadedLists == null)
				return;
			foreach (ValueList list in this.loadedLists)
				this.Add(list);
			this.loadedLists = null;
		}

		void ISerializable.GetObjectData(SerializationInfo info, StreamingContext context)
		{
			for (int i = 0; i < this.Count; i++)
				info.AddValue(i.ToString(System.Globalization.CultureInfo.InvariantCulture), this[i]);
			this.SerializeTag(info);
		}

		public IValueListsCollectionProvider Provider { get { return this.provider; } }

		public override bool IsReadOnly { get { return false; } }

		public ValueList this[int index] { get { return (ValueList)this.GetItem(index); } }

		public ValueList this[string key] { get { return (ValueList)this.GetItem(key); } }

		public ValueList Add()
		{
			return this.Add((string)null);
		}

		public ValueList Add(string key)
		{
			this.ValidateKeyDoesNotExist(key);
			ValueList list = new ValueList(key);
			this.Add(list);
			return list;
		}

		public int Add(ValueList list)
		{
			if (list.InternalID <= 0)
				list.InternalID = ++this.lastInternalID;
			else
				this.lastInternalID = Math.Max(this.lastInternalID, list.InternalID);
			if (this.appearances != null)
				list.InitAppearances(this.appearances);
			list.SubObjectPropChanged += this.SubObjectPropChangeHandler;
			int index = this.InternalAdd(list);
			this.NotifyPropChange(ValueListPropIds.ValueLists);
			return index;
		}

		public void Remove(ValueList list)
		{
			list.SubObjectPropChanged -= this.SubObjectPropChangeHandler;
			this.InternalRemove(list);
			this.NotifyPropChange(ValueListPropIds.ValueLists);
		}

		public void Clear()
		{
			for (int i = 0; i < this.Count; i++)
				this[i].SubObjectPropChanged -= this.SubObjectPropChangeHandler;
			this.InternalClear();
			this.NotifyPropChange(ValueListPropIds.ValueLists);
		}

		/// <summary>The value list with the internal id, or Nothing.</summary>
		public ValueList GetValueListFromInternalID(int internalID)
		{
			for (int i = 0; i < this.Count; i++)
			{
				if (this[i].InternalID == internalID)
					return this[i];
			}
			return null;
		}

		/// <summary>Gives every value list the collection shared appearances come from.</summary>
		public void InitAppearances(AppearancesCollection appearances)
		{
			this.appearances = appearances;
			for (int i = 0; i < this.Count; i++)
				this[i].InitAppearances(appearances);
		}

		/// <summary>Replaces the lists with copies of another collection's.</summary>
		public void InitializeFrom(ValueListsCollection source)
		{
			this.Clear();
			if (source == null)
				return;
			for (int i = 0; i < source.Count; i++)
				this.Add(source[i].Clone());
		}

		protected override void OnSubObjectPropChanged(PropChangeInfo propChange)
		{
			this.NotifyPropChange(ValueListPropIds.ValueList, propChange);
		}
	}
}
