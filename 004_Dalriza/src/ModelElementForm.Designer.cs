using System;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;
using Infragistics.Win.UltraWinToolbars;
using Infragistics.Win.UltraWinStatusBar;
using ActiproSoftware.UIStudio.TabStrip;

/// <summary>
/// The classifier's editor window: its definition, messages, states, attributes and timers on
/// the pages of a tab strip.
/// </summary>
public partial class ModelElementForm
{
	private ClassDefinition m_message;
	private ClassDefinition m_model;
	private Hashtable m_detailsMessageHash = new Hashtable();
	private Guid m_msgFromId = Guid.Empty;
	private bool m_disableMessageChange;
	private System.ComponentModel.Container m_disposableComponents;

	private UltraToolbarsManager m_envDataTypeToolbarsManager;
	private UltraStatusBar m_globalStatusBar;
	private TabStrip m_editorTabStrip;
	private Panel m_form1DockingArea;

	private Panel m_tabDefinition;
	private Panel m_tabDetails;
	private Panel m_tabColors;
	private Panel m_tabProperties;
	private Panel m_tabStates;
	private ClassifierTimersPage m_fmrOverviewTab;
	private ClassifierAttributesPage m_fmrMessageDescription;

	private TextBox m_txtName;
	private TextBox m_txtNamespace;
	private TextBox m_txtDescription;
	private CheckBox m_chkList;
	private CheckBox m_chkDiagram;
	private RadioButton m_optNonVirtual;
	private RadioButton m_optVirtual;
	private OptionComboEditor m_cboFrom;
	private TextBox m_txtDetailsMessage;
	private CheckBox m_chkApplyToAll;
	private CheckBox m_cblReturn;
	private TextBox m_txtReturnText;
	private CheckBox m_cblOption;
	private TextBox m_txtOptionText;
	private CheckBox m_cblModal;
	private TextBox m_txtModalText;

	/// <summary>
	/// Opens the editor of a classifier; the model keeps it as the classifier's window.
	/// </summary>
	public ModelElementForm(ClassDefinition message)
	{
		m_message = message;
		m_model = message;
		InitializeComponent();
		m_message.Modified += new EventHandler( Message_Modified );
		m_model.ElementDeleting += new ModelEventHandler( elementDeletingHandler );
		((Classifier)m_model).ModelChanged += new EventHandler( HandleModelChanged );
		if ( m_message.Model != null )
		{
			m_message.Model.SetViewForNode( m_message, this );
		}
	}

	#region Windows Form Designer generated code
	private void InitializeComponent()
	{
		this.m_disposableComponents = new System.ComponentModel.Container();
		this.m_envDataTypeToolbarsManager = new UltraToolbarsManager(this.m_disposableComponents);
		this.m_globalStatusBar = new UltraStatusBar();
		this.m_editorTabStrip = new TabStrip();
		this.m_form1DockingArea = new Panel();
		this.m_fmrOverviewTab = new ClassifierTimersPage();
		this.m_fmrMessageDescription = new ClassifierAttributesPage();
		this.SuspendLayout();
		//
		// m_tabDefinition: name, namespace, description, how the names are kept
		//
		this.m_tabDefinition = NewPage("Definition");
		this.m_txtName = AddTextBox(this.m_tabDefinition, "&Name:", 8, 24, false);
		this.m_txtNamespace = AddTextBox(this.m_tabDefinition, "Names&pace:", 36, 24, false);
		this.m_txtDescription = AddTextBox(this.m_tabDefinition, "&Description:", 64, 80, true);
		this.m_chkList = AddCheckBox(this.m_tabDefinition, "&Ignore the case of names", 168);
		this.m_chkDiagram = AddCheckBox(this.m_tabDefinition, "&Strip the parameters of messages", 192);
		//
		// m_tabDetails: the message names, for every sender or per sender
		//
		this.m_tabDetails = NewPage("Messages");
		this.m_optNonVirtual = new RadioButton();
		this.m_optNonVirtual.SetBounds(8, 8, 170, 20);
		this.m_optNonVirtual.Text = "&One list for all senders";
		this.m_optNonVirtual.CheckedChanged += new EventHandler(this.HandleApplyToAll);
		this.m_optVirtual = new RadioButton();
		this.m_optVirtual.SetBounds(180, 8, 170, 20);
		this.m_optVirtual.Text = "A list &per sender";
		this.m_cboFrom = new OptionComboEditor();
		this.m_cboFrom.SetBounds(96, 34, 272, 21);
		this.m_cboFrom.DropDownStyle = Infragistics.Win.DropDownStyle.DropDownList;
		this.m_cboFrom.SelectionChanged += new EventHandler(this.HandleBoxChange);
		Label fromLabel = new Label();
		fromLabel.SetBounds(8, 38, 86, 16);
		fromLabel.Text = "&From:";
		this.m_tabDetails.Controls.AddRange(new Control[] { this.m_optNonVirtual, this.m_optVirtual, fromLabel, this.m_cboFrom });
		this.m_txtDetailsMessage = AddTextBox(this.m_tabDetails, "Messages (one a line):", 62, 140, true);
		this.m_chkApplyToAll = AddCheckBox(this.m_tabDetails, "Don't update the messages from the diagrams", 228);
		//
		// m_tabColors, m_tabProperties
		//
		this.m_tabColors = NewPage("Colors");
		this.m_tabProperties = NewPage("Properties");
		//
		// m_tabStates: the states, actions and block texts
		//
		this.m_tabStates = NewPage("States");
		this.m_txtReturnText = AddTextBox(this.m_tabStates, "States:", 8, 50, true);
		this.m_cblReturn = AddCheckBox(this.m_tabStates, "Don't update the states from the diagrams", 78);
		this.m_txtOptionText = AddTextBox(this.m_tabStates, "Actions:", 104, 50, true);
		this.m_cblOption = AddCheckBox(this.m_tabStates, "Don't update the actions from the diagrams", 174);
		this.m_txtModalText = AddTextBox(this.m_tabStates, "Blocks:", 200, 50, true);
		this.m_cblModal = AddCheckBox(this.m_tabStates, "Don't update the blocks from the diagrams", 270);
		//
		// m_editorTabStrip, m_globalStatusBar
		//
		this.m_editorTabStrip.Dock = DockStyle.Fill;
		this.m_globalStatusBar.Dock = DockStyle.Bottom;
		this.m_form1DockingArea.Dock = DockStyle.Top;
		this.m_form1DockingArea.Height = 0;
		//
		// ModelElementForm
		//
		this.ClientSize = new Size(400, 360);
		// the pages stand in the form until InitializeFormControls puts them on the tab strip
		this.Controls.AddRange(new Control[] { this.m_tabDefinition, this.m_tabDetails, this.m_tabColors, this.m_tabProperties, this.m_tabStates, this.m_fmrOverviewTab, this.m_fmrMessageDescription });
		this.Controls.Add(this.m_editorTabStrip);
		this.Controls.Add(this.m_form1DockingArea);
		this.Controls.Add(this.m_globalStatusBar);
		this.StartPosition = FormStartPosition.CenterParent;
		this.ResumeLayout(false);
	}
	#endregion

	private static Panel NewPage(string text)
	{
		Panel page = new Panel();
		page.Text = text;
		return page;
	}

	private static TextBox AddTextBox(Panel page, string caption, int top, int height, bool multiline)
	{
		Label label = new Label();
		TextBox textBox = new TextBox();
		textBox.Multiline = multiline;
		if (multiline)
		{
			label.SetBounds(8, top, 360, 16);
			textBox.SetBounds(8, top + 18, 360, height);
			textBox.ScrollBars = ScrollBars.Vertical;
		}
		else
		{
			label.SetBounds(8, top + 4, 86, 16);
			textBox.SetBounds(96, top, 272, height);
		}
		label.Text = caption;
		page.Controls.Add(label);
		page.Controls.Add(textBox);
		return textBox;
	}

	private static CheckBox AddCheckBox(Panel page, string caption, int top)
	{
		CheckBox checkBox = new CheckBox();
		checkBox.SetBounds(8, top, 360, 20);
		checkBox.Text = caption;
		page.Controls.Add(checkBox);
		return checkBox;
	}
}
