using System;
using System.Windows.Forms;
using Infragistics.Win;

/// <summary>
/// The combo editor of the edit pages and dialogs: a type-ahead combo whose list holds value
/// and text pairs (lifeline names, classifiers, search options), with the helpers the pages use
/// to fill it, select in it and read it.
/// </summary>
public class OptionComboEditor : TypeAheadComboEditor
{
	private bool m_autoSelectFirstItem;
	private Control m_companion;

	public OptionComboEditor()
	{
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
	/// The data value of the selected item, or null.
	/// </summary>
	public object SelectedItemValue
	{
		get {return SelectedDataValue;}
	}

	public object GetSelectedValue()
	{
		return SelectedDataValue;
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

	public void SetText(string text)
	{
		ApplyText(text);
	}

	/// <summary>
	/// Clears the value and the selection.
	/// </summary>
	public void ClearValue()
	{
		SelectedItem = null;
		Value = null;
	}

	public void ResetSelection()
	{
		SelectedItem = null;
	}

	public void ClearSelection()
	{
		SelectedItem = null;
	}

	/// <summary>
	/// Empties the list and the text.
	/// </summary>
	public void Reset()
	{
		Items.Clear();
		ClearValue();
		ClearText();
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
		if (m_autoSelectFirstItem && SelectedItem == null && Items.Count > 0)
			SelectItemAt(0);
	}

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
