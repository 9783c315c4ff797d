using System.Collections;
using System.Windows.Forms;

/// <summary>
/// Shows the commands and the keyboard shortcuts the active scheme gives them.
/// </summary>
public class KeyboardMappingDialog : Form
{
	private ListView commandList = new ListView();
	private Button closeButton = new Button();

	public KeyboardMappingDialog()
	{
		commandList.View = View.Details;
		commandList.Dock = DockStyle.Fill;
		commandList.Columns.Add(string.Empty, 200);
		commandList.Columns.Add(string.Empty, 150);
		closeButton.Dock = DockStyle.Bottom;
		closeButton.DialogResult = DialogResult.OK;
		closeButton.Text = "OK";
		Controls.Add(commandList);
		Controls.Add(closeButton);
		AcceptButton = closeButton;
		CancelButton = closeButton;
		Width = 400;
		Height = 400;
	}

	/// <summary>Fills the list with the router's commands and their shortcut texts.</summary>
	public void LoadCommands()
	{
		commandList.Items.Clear();
		foreach (CommandDefinition command in CommandRouter.GetInstance().GetCommands())
		{
			ArrayList shortcuts = new ArrayList();
			foreach (ShortcutKey shortcut in command.KeyShortcuts)
			{
				shortcuts.Add(shortcut.Text);
			}
			ListViewItem item = new ListViewItem(command.Caption);
			item.SubItems.Add(string.Join(", ", (string[])shortcuts.ToArray(typeof(string))));
			item.Tag = command;
			commandList.Items.Add(item);
		}
	}

	/// <summary>The list of commands.</summary>
	public ListView CommandList
	{
		get { return commandList; }
	}
}
