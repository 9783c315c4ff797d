using System;
using System.Windows.Forms;
using Infragistics.Win;

/// <summary>
/// The combo editor of the edit pages and dialogs: its list holds value and text pairs
/// (lifeline names, classifiers, search options); the pages fill it, select in it by value or
/// position, and read the selected value or the typed text.
/// </summary>
public class OptionComboEditor : ComboBox
{
	private ValueList m_valueList = new ValueList();
	private bool m_autoSelectFirstItem;
	private Control m_companion;
	private ValueListSortStyle m_sortStyle = ValueListSortStyle.None;
	private bool m_filling;

	/// <summary>
	/// The selection changed (by the user or by the page).
	/// </summary>
	public event EventHandler SelectionChanged;

	public OptionComboEditor()
	{
		m_valueList.ListChanged += new ValueListChangedEventHandler(ItemsChanged);
	}

	#region List
	/// <summary>
	/// The value and text pairs of the list.
	/// </summary>
	public new ValueListItemsCollection Items
	{
		get {return m_valueList.ValueListItems;}
	}

	/// <summary>
	/// Shows the list's items in the drop-down, in the list's order or sorted by text.
	/// </summary>
	private void ItemsChanged(object sender, EventArgs e)
	{
		object selected = SelectedDataValue;
		m_filling = true;
		try
		{
			base.Items.Clear();
			ValueListItem[] items = Items.ToArray();
			if (m_sortStyle != ValueListSortStyle.None)
			{
				Array.Sort(items, delegate(ValueListItem a, ValueListItem b)
				{
					int order = string.Compare(a.DisplayText, b.DisplayText, StringComparison.CurrentCultureIgnoreCase);
					return m_sortStyle == ValueListSortStyle.Descending ? -order : order;
				});
			}
			foreach (ValueListItem item in items)
				base.Items.Add(new Entry(item));
		}
		finally
		{
			m_filling = false;
		}
		if (selected != null)
			SelectMatchingItem(selected, -1);
	}

	/// <summary>
	/// A list item as the drop-down shows it (its text).
	/// </summary>
	private class Entry
	{
		public readonly ValueListItem Item;

		public Entry(ValueListItem item)
		{
			Item = item;
		}

		public override string ToString()
		{
			return Item.DisplayText != null ? Item.DisplayText : (Item.DataValue == null ? string.Empty : Item.DataValue.ToString());
		}
	}

	public ValueListSortStyle SortStyle
	{
		get {return m_sortStyle;}
		set
		{
			m_sortStyle = value;
			ItemsChanged(this, EventArgs.Empty);
		}
	}

	public new Infragistics.Win.DropDownStyle DropDownStyle
	{
		get {return base.DropDownStyle == ComboBoxStyle.DropDownList ? Infragistics.Win.DropDownStyle.DropDownList : Infragistics.Win.DropDownStyle.DropDown;}
		set {base.DropDownStyle = value == Infragistics.Win.DropDownStyle.DropDownList ? ComboBoxStyle.DropDownList : ComboBoxStyle.DropDown;}
	}

	/// <summary>
	/// Whether filling the list selects its first item.
	/// </summary>
	public bool AutoSelectFirstItem
	{
		get {return m_autoSelectFirstItem;}
		set {m_autoSelectFirstItem = value;}
	}

	/// <summary>
	/// Empties the list.
	/// </summary>
	public void ResetItems()
	{
		Items.Clear();
	}

	/// <summary>
	/// Shows the list again after its items changed (selecting the first one when asked).
	/// </summary>
	public void RefreshItems()
	{
		ItemsChanged(this, EventArgs.Empty);
		if (m_autoSelectFirstItem && SelectedIndex < 0 && base.Items.Count > 0)
			SelectItemAt(0);
	}

	/// <summary>
	/// Removes every item whose value is the value.
	/// </summary>
	public void RemoveMatchingItems(object value)
	{
		for (int i = Items.Count - 1; i >= 0; i--)
		{
			if (object.Equals(Items[i].DataValue, value))
				Items.RemoveAt(i);
		}
	}

	/// <summary>
	/// True when the text is the text of an item of the list.
	/// </summary>
	public bool IsItemInList
	{
		get
		{
			foreach (ValueListItem item in Items)
			{
				if (item.DisplayText == Text)
					return true;
			}
			return false;
		}
	}
	#endregion

	#region Selection
	/// <summary>
	/// The selected item, or null.
	/// </summary>
	public new ValueListItem SelectedItem
	{
		get
		{
			Entry entry = base.SelectedItem as Entry;
			return entry == null ? null : entry.Item;
		}
		set
		{
			int index = -1;
			for (int i = 0; i < base.Items.Count && value != null; i++)
			{
				if (((Entry)base.Items[i]).Item == value)
					index = i;
			}
			SelectedIndex = index;
		}
	}

	/// <summary>
	/// The value of the selected item, else the typed text (null when empty).
	/// </summary>
	public object Value
	{
		get
		{
			ValueListItem item = SelectedItem;
			if (item != null)
				return item.DataValue;
			return Text.Length == 0 ? null : Text;
		}
		set
		{
			if (value == null)
			{
				SelectedIndex = -1;
				Text = string.Empty;
			}
			else if (!SelectMatchingItem(value, -1))
			{
				Text = value.ToString();
			}
		}
	}

	public object SelectedDataValue
	{
		get
		{
			ValueListItem item = SelectedItem;
			return item == null ? null : item.DataValue;
		}
	}

	public object SelectedItemValue
	{
		get {return SelectedDataValue;}
	}

	public object GetSelectedValue()
	{
		return SelectedDataValue;
	}

	public void SelectItemAt(int index)
	{
		SelectedIndex = index >= 0 && index < base.Items.Count ? index : -1;
	}

	/// <summary>
	/// Selects the item with the value; else the item at the backup position (none for -1).
	/// True when an item with the value was found.
	/// </summary>
	public bool SelectMatchingItem(object value, int backupIndex)
	{
		for (int i = 0; i < base.Items.Count; i++)
		{
			if (object.Equals(((Entry)base.Items[i]).Item.DataValue, value))
			{
				SelectItemAt(i);
				return true;
			}
		}
		if (backupIndex >= 0 && backupIndex < base.Items.Count)
			SelectItemAt(backupIndex);
		return false;
	}

	public void ClearValue()
	{
		SelectedIndex = -1;
	}

	public void ResetSelection()
	{
		SelectedIndex = -1;
	}

	public void ClearSelection()
	{
		SelectionLength = 0;
	}

	/// <summary>
	/// Empties the list, the selection and the text.
	/// </summary>
	public void Reset()
	{
		Items.Clear();
		SelectedIndex = -1;
		Text = string.Empty;
	}

	public void ClearText()
	{
		Text = string.Empty;
	}

	public void SetText(string text)
	{
		Text = text == null ? string.Empty : text;
	}

	public int TextLength
	{
		get {return Text.Length;}
	}

	protected override void OnSelectedIndexChanged(EventArgs e)
	{
		base.OnSelectedIndexChanged(e);
		if (!m_filling && SelectionChanged != null)
			SelectionChanged(this, e);
	}
	#endregion

	/// <summary>
	/// The control that goes with this one (its label, or the other end of a pair of combos).
	/// </summary>
	public void SetCompanion(Control companion)
	{
		m_companion = companion;
	}

	public Control Companion
	{
		get {return m_companion;}
	}
}
