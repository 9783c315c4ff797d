using System;
using System.Windows.Forms;

/// <summary>
/// Shows the program's message boxes.
/// </summary>
public static class DialogService
{
	public static readonly string NewLine = Environment.NewLine;

	public static DialogResult Show(string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icon, MessageBoxDefaultButton defaultButton)
	{
		return MessageBox.Show(text, caption, buttons, icon, defaultButton);
	}
}
