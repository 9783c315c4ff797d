using System;
using System.Drawing;
using System.Windows.Forms;

/// <summary>
/// A small modal dialog that offers a list to choose one item from (the new item's template, the
/// kind an element is changed to).
/// </summary>
public static class ListChooser
{
	/// <summary>
	/// Shows the items (by their display member, when one is named) with the one at the selected index
	/// chosen (none for -1); returns the chosen item's index, or -1 when the dialog is cancelled.
	/// </summary>
	public static int Choose(IWin32Window owner, string title, object[] items, string displayMember, int selected)
	{
		using (Form chooser = new Form())
		using (ListBox list = new ListBox())
		using (Button okButton = new Button())
		using (Button cancelButton = new Button())
		{
			chooser.Text = title;
			chooser.FormBorderStyle = FormBorderStyle.FixedDialog;
			chooser.StartPosition = FormStartPosition.CenterParent;
			chooser.MinimizeBox = false;
			chooser.MaximizeBox = false;
			chooser.ShowInTaskbar = false;
			chooser.ClientSize = new Size(280, 240);
			list.SetBounds(8, 8, 264, 190);
			if (displayMember != null)
				list.DisplayMember = displayMember;
			list.Items.AddRange(items);
			list.SelectedIndex = selected;
			okButton.SetBounds(116, 206, 75, 24);
			okButton.Text = "OK";
			okButton.DialogResult = DialogResult.OK;
			cancelButton.SetBounds(197, 206, 75, 24);
			cancelButton.Text = "Cancel";
			cancelButton.DialogResult = DialogResult.Cancel;
			chooser.Controls.AddRange(new Control[] { list, okButton, cancelButton });
			chooser.AcceptButton = okButton;
			chooser.CancelButton = cancelButton;

			return (chooser.ShowDialog(owner) == DialogResult.OK) ? list.SelectedIndex : -1;
		}
	}
}
