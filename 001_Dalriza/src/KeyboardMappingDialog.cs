using System.Collections;
using System.Windows.Forms;

/// <summary>
/// Shows the commands and the keyboard shortcuts the active scheme gives them; a key pressed in the key box and
/// Assign give the chosen command that key in the person's own scheme, which the router saves.
/// </summary>
public class KeyboardMappingDialog : Form
{
	private ListView commandList = new ListView();
	private Button closeButton = new Button();
	private TextBox keyBox = new TextBox();
	private Button assignButton = new Button();
	private Keys key = Keys.None;

	public KeyboardMappingDialog()
	{
		commandList.View = View.Details;
		commandList.Dock = DockStyle.Fill;
		commandList.Columns.Add("Command", 200);
		commandList.Columns.Add("Keys", 150);
		commandList.FullRowSelect = true;
		commandList.MultiSelect = false;
		keyBox.Dock = DockStyle.Bottom;
		keyBox.ReadOnly = true;
		keyBox.KeyDown += new KeyEventHandler(EH_KeyBoxKeyDown);
		assignButton.Dock = DockStyle.Bottom;
		assignButton.Text = "Assign";
		assignButton.Click += new System.EventHandler(EH_AssignClick);
		closeButton.Dock = DockStyle.Bottom;
		closeButton.DialogResult = DialogResult.OK;
		closeButton.Text = "OK";
		Controls.Add(commandList);
		Controls.Add(keyBox);
		Controls.Add(assignButton);
		Controls.Add(closeButton);
		AcceptButton = closeButton;
		CancelButton = closeButton;
		Text = "Customize Keyboard";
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

	// the box takes the key pressed in it, if it is one the router's key filter handles
	private void EH_KeyBoxKeyDown(object sender, KeyEventArgs e)
	{
		if (CommandRouter.ShouldHandleKey((int)e.KeyCode, e.Modifiers, false))
		{
			key = e.KeyData;
			keyBox.Text = new ShortcutKey(key).Text;
		}
		e.Handled = e.SuppressKeyPress = true;
	}

	// Binds the key to the chosen command in its context, in the person's own scheme (made on the base scheme and
	// starting from the command's keys there), and saves the schemes.
	private void EH_AssignClick(object sender, System.EventArgs e)
	{
		if (commandList.SelectedItems.Count == 0 || key == Keys.None)
			return;
		CommandDefinition command = (CommandDefinition)commandList.SelectedItems[0].Tag;
		CommandRouter router = CommandRouter.GetInstance();
		if (!router.ActiveScheme.IsCustom())
		{
			KeyboardMappingScheme scheme = new KeyboardMappingScheme("Custom");
			scheme.SetBaseScheme(router.BaseScheme);
			router.AddScheme(scheme, true);
			router.ActivateScheme(scheme.GetName());
		}
		ArrayList shortcuts = router.ActiveScheme.GetShortcuts(command.CommandId);
		if (shortcuts == router.BaseScheme.GetShortcuts(command.CommandId))
			foreach (ShortcutKey shortcut in shortcuts)
				router.ActiveScheme.AddShortcut(command.CommandId, shortcut.Clone());
		// the key leaves every command holding it in that context (the chosen one gets it once), which keeps its other keys in the person's scheme
		ShortcutKey assigned = new ShortcutKey(key, Keys.None, (ActionNode)command.Contexts[0]);
		foreach (CommandDefinition other in router.GetCommands())
			foreach (ShortcutKey held in other.KeyShortcuts)
				if (held.IsSameAs(assigned))
				{
					router.ActiveScheme.EnsureCommand(other.CommandId);
					router.ActiveScheme.GetShortcuts(other.CommandId).Clear();
					foreach (ShortcutKey kept in other.KeyShortcuts)
						if (!kept.IsSameAs(assigned))
							router.ActiveScheme.AddShortcut(other.CommandId, kept.Clone());
				}
		router.BindKeyContext(command.CommandId, key, ((ActionNode)command.Contexts[0]).Level);
		router.ReloadSchemes(true);
		LoadCommands();
	}

	/// <summary>The box that takes the key to assign.</summary>
	public TextBox KeyBox
	{
		get { return keyBox; }
	}

	/// <summary>The button that gives the chosen command the key.</summary>
	public Button AssignButton
	{
		get { return assignButton; }
	}

	/// <summary>The list of commands.</summary>
	public ListView CommandList
	{
		get { return commandList; }
	}
}
