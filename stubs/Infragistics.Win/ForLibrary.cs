// Stands in for the control suite's shared types (Infragistics.Win) that the library part (001) and its toolbar,
// tree and editor stand-ins call: only the members they call. The grid worktree owns these types; this file adds
// what the library needs until their part lands.
using System;
using System.Collections;

namespace Infragistics.Win
{
	public enum DropDownStyle
	{
		Default,
		DropDown,
		DropDownList,
	}

	public enum TextTrimming
	{
		Default,
		None,
		Character,
		Word,
		EllipsisCharacter,
		EllipsisWord,
		EllipsisPath,
	}

	public partial class Appearance
	{
		public object Image { get; set; }
		public TextTrimming TextTrimming { get; set; }
	}

	public partial class ValueListItem
	{
		public object DataValue { get; set; }
		public string DisplayText { get; set; }
	}

	public partial class ValueListItemsCollection : IEnumerable
	{
		private readonly ArrayList items = new ArrayList();

		public int Count
		{
			get { return items.Count; }
		}

		public ValueListItem this[int index]
		{
			get { return (ValueListItem)items[index]; }
		}

		public ValueListItem Add(object dataValue, string displayText)
		{
			ValueListItem item = new ValueListItem();
			item.DataValue = dataValue;
			item.DisplayText = displayText;
			items.Add(item);
			return item;
		}

		public void Clear()
		{
			items.Clear();
		}

		public IEnumerator GetEnumerator()
		{
			return items.GetEnumerator();
		}
	}

	public partial class ValueList
	{
		private readonly ValueListItemsCollection valueListItems = new ValueListItemsCollection();

		public ValueListItemsCollection ValueListItems
		{
			get { return valueListItems; }
		}
	}
}
