using System.Windows.Forms;

/// <summary>
/// Key handling shared by the dialogs.
/// </summary>
public static class ControlHooks
{
	/// <summary>
	/// Enter accepts and Escape cancels the dialog; true when the key was handled.
	/// </summary>
	public static bool HandleDialogKey(Form dialog, Keys keyData)
	{
		if (keyData == Keys.Enter && dialog.AcceptButton != null)
		{
			dialog.AcceptButton.PerformClick();
			return true;
		}
		if (keyData == Keys.Escape && dialog.CancelButton != null)
		{
			dialog.CancelButton.PerformClick();
			return true;
		}
		return false;
	}

	/// <summary>
	/// Up and Down move the selection of the dialog's focused list view; true when the key was
	/// handled.
	/// </summary>
	public static bool AdjustSelectionWithArrowKeysInListView(Form dialog, Keys keyData)
	{
		ListView list = dialog.ActiveControl as ListView;
		if (list == null || list.Items.Count == 0 || (keyData != Keys.Up && keyData != Keys.Down))
			return false;
		int index = list.SelectedIndices.Count > 0 ? list.SelectedIndices[0] : -1;
		index += keyData == Keys.Up ? -1 : 1;
		if (index < 0 || index >= list.Items.Count)
			return true;
		list.SelectedIndices.Clear();
		list.Items[index].Selected = true;
		list.Items[index].Focused = true;
		list.EnsureVisible(index);
		return true;
	}
}
