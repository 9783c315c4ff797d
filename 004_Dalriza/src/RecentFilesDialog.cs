using System;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using Dalriza.Common;

/// <summary>
/// The dialog at start: open a recent model, open another file, or start a new model; and
/// whether to open the most recent model at start from now on instead of asking.
/// </summary>
public class RecentFilesDialog : Form
{
	private ListBox m_recentList = new ListBox();
	private Button m_openRecentButton = new Button();
	private Button m_openOtherButton = new Button();
	private Button m_newButton = new Button();
	private Button m_cancelButton = new Button();
	private CheckBox m_autoOpenCheckBox = new CheckBox();
	private MRUItemList m_items;
	private int m_firstItem;
	private bool m_isLocked;
	private bool m_hasChanged;
	private bool m_isDirty;

	public RecentFilesDialog()
	{
		Text = "Recent Systems";
		FormBorderStyle = FormBorderStyle.FixedDialog;
		StartPosition = FormStartPosition.CenterScreen;
		MaximizeBox = false;
		MinimizeBox = false;
		ShowInTaskbar = false;
		ClientSize = new Size(420, 260);

		m_recentList.SetBounds(12, 12, 290, 200);
		m_recentList.DoubleClick += new EventHandler(OpenRecent_Click);
		m_openRecentButton.SetBounds(314, 12, 94, 24);
		m_openRecentButton.Text = "&Open";
		m_openRecentButton.Click += new EventHandler(OpenRecent_Click);
		m_openOtherButton.SetBounds(314, 42, 94, 24);
		m_openOtherButton.Text = "&Browse...";
		m_openOtherButton.Click += new EventHandler(OpenOther_Click);
		m_newButton.SetBounds(314, 72, 94, 24);
		m_newButton.Text = "&New";
		m_newButton.Click += new EventHandler(New_Click);
		m_cancelButton.SetBounds(314, 188, 94, 24);
		m_cancelButton.Text = "Cancel";
		m_cancelButton.DialogResult = DialogResult.Cancel;
		m_autoOpenCheckBox.SetBounds(12, 226, 396, 24);
		m_autoOpenCheckBox.Text = "Open the most recent system at start";

		Controls.AddRange(new Control[] { m_recentList, m_openRecentButton, m_openOtherButton, m_newButton, m_cancelButton, m_autoOpenCheckBox });
		AcceptButton = m_openRecentButton;
		CancelButton = m_cancelButton;
	}

	/// <summary>Lists the items of the list from the given one on; the box shows the saved setting.</summary>
	public void LoadRecentItems(MRUItemList items, int firstItem)
	{
		m_items = items;
		m_firstItem = firstItem;
		m_recentList.Items.Clear();
		m_autoOpenCheckBox.Checked = ErrorReporter.Instance.AutoLoadRecentDocument;

		for (int index = firstItem; index < items.Count; index++)
		{
			m_recentList.Items.Add(items.GetItem(index).GetKey());
		}

		if (m_recentList.Items.Count > 0)
		{
			m_recentList.SelectedIndex = 0;
		}
	}

	/// <summary>Open the most recent model at start instead of asking.</summary>
	public bool AutoOpen
	{
		get
		{
			return m_autoOpenCheckBox.Checked;
		}
	}

	/// <summary>A recent model was opened.</summary>
	public bool IsLocked
	{
		get
		{
			return m_isLocked;
		}
	}

	/// <summary>A model from another file was opened.</summary>
	public bool HasChanged
	{
		get
		{
			return m_hasChanged;
		}
	}

	/// <summary>A new model was started.</summary>
	public bool IsDirty
	{
		get
		{
			return m_isDirty;
		}
	}

	/// <summary>
	/// Ticked, the next start opens the most recent model instead of showing this dialog
	/// (unticked, the controller keeps the dialog).
	/// </summary>
	protected override void OnFormClosed(FormClosedEventArgs e)
	{
		if (AutoOpen)
		{
			ErrorReporter.Instance.TheRegistryDataManager.SetValue(Strings.ShowStartupDialog, false);
		}
		base.OnFormClosed(e);
	}

	private void OpenRecent_Click(object sender, EventArgs e)
	{
		if (m_recentList.SelectedIndex < 0)
		{
			return;
		}

		MRUListItem item = m_items.GetItem(m_firstItem + m_recentList.SelectedIndex);
		if (File.Exists(item.GetValue()) && ErrorReporter.Instance.LoadModelFromFile(item.GetValue(), null, null))
		{
			m_isLocked = true;
			DialogResult = DialogResult.OK;
		}
	}

	private void OpenOther_Click(object sender, EventArgs e)
	{
		if (ErrorReporter.Instance.LoadModelFromMenu())
		{
			m_hasChanged = true;
			DialogResult = DialogResult.OK;
		}
	}

	private void New_Click(object sender, EventArgs e)
	{
		if (ErrorReporter.Instance.OpenFallbackDocument())
		{
			m_isDirty = true;
			DialogResult = DialogResult.OK;
		}
	}
}
