using System;
using System.Collections;
using System.Windows.Forms;

using Infragistics.Win.UltraWinToolbars;
using Infragistics.Win.UltraWinStatusBar;
using ActiproSoftware.UIStudio.TabStrip;

/// <summary>
/// The base of the editor windows of a model element: the element's pages on a tab strip, its
/// data loaded into the controls when the window opens and saved back when it closes (when a
/// control changed it), its layout kept between openings, and help on F1.
/// </summary>
public abstract class EditorFormBase : Form
{
	private Hashtable m_tabs = new Hashtable();
	private ArrayList m_nonModifyControls = new ArrayList();
	private bool m_isDirty;
	private bool m_updatingFormData;
	private bool m_savingFormData;
	private bool m_formInformationChanged;

	protected EditorFormBase()
	{
		KeyPreview = true;
	}

	// --------------------------------------------------------------------------
	/// <summary>The command context of the window (which commands apply).</summary>
	public virtual long GetCommandContextId()
	{
		return 0;
	}

	/// <summary>Sets the controls up once the subclass has created them.</summary>
	protected virtual void InitializeFormControls()
	{
		HookChanges(this);
	}

	/// <summary>Fills the controls from the element; false when it could not.</summary>
	protected virtual bool LoadFormData()
	{
		SetDirty(false);
		m_formInformationChanged = false;
		return true;
	}

	/// <summary>Writes the controls back into the element.</summary>
	protected virtual void SaveFormData()
	{
		SetDirty(false);
	}

	/// <summary>The saved layout of the window; null when there is none.</summary>
	protected virtual FormLayout GetFormLayout()
	{
		return null;
	}

	protected virtual void SaveFormLayout()
	{
	}

	protected virtual void UpdateCaption()
	{
	}

	/// <summary>Shows the window's help topic; false when it has none.</summary>
	protected virtual bool ShowHelp()
	{
		return false;
	}

	// --------------------------------------------------------------------------
	/// <summary>Puts a page on the tab strip at the given place.</summary>
	protected void RegisterTab(int index, Control page)
	{
		m_tabs[index] = page;

		if (TabStrip != null)
		{
			TabPage tabPage = new TabPage(page.Text);
			page.Dock = DockStyle.Fill;
			tabPage.Controls.Add(page);
			TabStrip.TabPages.Insert(Math.Min(index, TabStrip.TabPages.Count), tabPage);
		}
	}

	protected void SetActiveTab(int index)
	{
		Control page = (Control)m_tabs[index];

		if ((TabStrip != null) && (page != null) && (page.Parent is TabPage))
		{
			TabStrip.SelectedTab = (TabPage)page.Parent;
		}
	}

	/// <summary>A control whose changes do not change the element (a filter, a chooser).</summary>
	protected void RegisterNonModifyControl(Control control)
	{
		m_nonModifyControls.Add(control);
	}

	/// <summary>While the controls are filled from the element, their changes change nothing.</summary>
	protected void BeginUpdateFormData(bool begin)
	{
		m_updatingFormData = begin;
	}

	protected void BeginSaveFormData(bool begin)
	{
		m_savingFormData = begin;
	}

	/// <summary>Each change shows in the caption (a name box's text), not only the first.</summary>
	protected void SetDirty(bool dirty)
	{
		m_isDirty = dirty;
		UpdateCaption();
	}

	private void HookChanges(Control parent)
	{
		foreach (Control control in parent.Controls)
		{
			control.TextChanged += new EventHandler(OnControlChanged);
			if (control is CheckBox)
			{
				((CheckBox)control).CheckedChanged += new EventHandler(OnControlChanged);
			}
			else if (control is RadioButton)
			{
				((RadioButton)control).CheckedChanged += new EventHandler(OnControlChanged);
			}
			HookChanges(control);
		}
	}

	private void OnControlChanged(object sender, EventArgs e)
	{
		if (!m_updatingFormData && !m_savingFormData && !m_nonModifyControls.Contains(sender))
		{
			SetDirty(true);
		}
	}

	// --------------------------------------------------------------------------
	protected override void OnLoad(EventArgs e)
	{
		base.OnLoad(e);

		InitializeFormControls();

		FormLayout layout = GetFormLayout();
		if (layout != null)
		{
			layout.RestoreLayout(this);
		}

		LoadFormData();
	}

	/// <summary>The element changed elsewhere: an unchanged window shows it again.</summary>
	protected override void OnActivated(EventArgs e)
	{
		base.OnActivated(e);

		if (m_formInformationChanged && !m_isDirty)
		{
			LoadFormData();
		}
	}

	/// <summary>Writes changed controls back into the element (before the model is saved).</summary>
	public void SaveChanges()
	{
		if (m_isDirty)
		{
			SaveFormData();
		}
	}

	protected override void OnFormClosing(FormClosingEventArgs e)
	{
		base.OnFormClosing(e);

		if (!e.Cancel)
		{
			if (m_isDirty)
			{
				SaveFormData();
			}
			SaveFormLayout();
		}
	}

	protected override void OnKeyDown(KeyEventArgs e)
	{
		if ((e.KeyCode == Keys.F1) && ShowHelp())
		{
			e.Handled = true;
		}

		base.OnKeyDown(e);
	}

	#region EditorFormBase properties ***

	public bool IsDirty
	{
		get
		{
			return m_isDirty;
		}
	}

	/// <summary>Set when the edited element changed outside this window: an unchanged window shows it again.</summary>
	protected bool FormInformationChanged
	{
		get
		{
			return m_formInformationChanged;
		}
		set
		{
			m_formInformationChanged = value;
			if (value && !m_isDirty && Visible)
			{
				LoadFormData();
			}
		}
	}

	protected string CurrentCaption
	{
		get
		{
			return Text;
		}
	}

	protected abstract UltraToolbarsManager ToolbarsManager { get; }
	protected abstract UltraStatusBar StatusBar { get; }
	protected abstract TabStrip TabStrip { get; }
	#endregion
}
