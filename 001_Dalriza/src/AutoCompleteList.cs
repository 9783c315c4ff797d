using System;
using System.Collections;
using System.Windows.Forms;

/// <summary>
/// The suggestion list of an autocomplete combo: it shows the entries that match the typed text, and the one picked
/// with the arrow keys or the mouse.
/// </summary>
public class AutoCompleteList : ListBox
{
	private ArrayList strings = new ArrayList();
	private AutoCompleteMatching matchStyle = AutoCompleteMatching.Contains;
	private int drawItemTotal = 6;
	private bool hasMouseActivity;

	public AutoCompleteList()
	{
		IntegralHeight = false;
	}

	/// <summary>Whether the mouse has been used in the list since it opened.</summary>
	public bool HasMouseActivity
	{
		get { return hasMouseActivity; }
	}

	public void SetHasMouseActivity(bool value)
	{
		hasMouseActivity = value;
	}

	/// <summary>Sets how many entries the list shows at most.</summary>
	public void SetDrawItemTotal(int total)
	{
		drawItemTotal = total;
	}

	public void ClearStrings()
	{
		strings.Clear();
	}

	public void AddString(string text)
	{
		strings.Add(text);
	}

	public void UpdateMatchStyle(AutoCompleteMatching style)
	{
		matchStyle = style;
	}

	/// <summary>Shows the entries that match the text (ignoring case), in their order.</summary>
	public void SetFilter(string text)
	{
		BeginUpdate();
		Items.Clear();
		string filter = text == null ? string.Empty : text.ToLowerInvariant();
		foreach (string entry in strings)
		{
			string lower = entry == null ? string.Empty : entry.ToLowerInvariant();
			bool match = matchStyle == AutoCompleteMatching.StartsWith ? lower.StartsWith(filter) : lower.IndexOf(filter) >= 0;
			if (match && filter.Length > 0)
				Items.Add(entry);
		}
		EndUpdate();
	}

	public bool HasMatches
	{
		get { return Items.Count > 0; }
	}

	/// <summary>The height that shows the matches, up to the number of entries shown.</summary>
	public int GetDesiredHeight()
	{
		return ItemHeight * Math.Max(1, Math.Min(Items.Count, drawItemTotal)) + 4;
	}

	/// <summary>The text of the picked entry (the first match when none is picked).</summary>
	public string GetDisplayText()
	{
		if (SelectedIndex >= 0)
			return (string)Items[SelectedIndex];
		return Items.Count > 0 ? (string)Items[0] : string.Empty;
	}

	public void SelectNext()
	{
		if (Items.Count > 0)
			SelectedIndex = Math.Min(SelectedIndex + 1, Items.Count - 1);
	}

	public void SelectPrevious()
	{
		if (Items.Count > 0)
			SelectedIndex = Math.Max(SelectedIndex - 1, 0);
	}

	/// <summary>Forgets the pick and the mouse use (the list closed).</summary>
	public void Reset()
	{
		SelectedIndex = -1;
		hasMouseActivity = false;
	}

	protected override void OnMouseMove(MouseEventArgs e)
	{
		// A move that reaches the list once it closed (Mono sends one after the click that picks) is no use of it.
		hasMouseActivity = Parent != null;
		int index = IndexFromPoint(e.Location);
		if (index >= 0 && index != SelectedIndex)
			SelectedIndex = index;
		base.OnMouseMove(e);
	}
}
