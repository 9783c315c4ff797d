using System;
using System.Drawing;
using System.Windows.Forms;

using MainForm = Dalriza.SDB.MainForm;

public partial class SearchReplaceForm
{
	private Infragistics.Win.Misc.UltraButton btReplaceAll;

	public SearchReplaceForm()
	{
		InitializeComponent();
	}

	#region Windows Form Designer generated code
	private void InitializeComponent()
	{
		this.lbLabel = new System.Windows.Forms.Label();
		this.m_pSearchElementCombo = new OptionComboEditor();
		this.m_pStringLabel = new System.Windows.Forms.Label();
		this.m_pStringTextBox = new OptionComboEditor();
		this.m_pReplaceWithCaption = new System.Windows.Forms.Label();
		this.m_pReplaceComboEditor = new OptionComboEditor();
		this.groupBox1 = new System.Windows.Forms.GroupBox();
		this.cbMessageLabels = new System.Windows.Forms.CheckBox();
		this.cbComments = new System.Windows.Forms.CheckBox();
		this.cbStereotypes = new System.Windows.Forms.CheckBox();
		this.cbDiagramNames = new System.Windows.Forms.CheckBox();
		this.cbTaggedValues = new System.Windows.Forms.CheckBox();
		this.cbKeywords = new System.Windows.Forms.CheckBox();
		this.cbDescriptions = new System.Windows.Forms.CheckBox();
		this.groupBox2 = new System.Windows.Forms.GroupBox();
		this.cbCaseSensitive = new System.Windows.Forms.CheckBox();
		this.cbWholeWord = new System.Windows.Forms.CheckBox();
		this.cbRegularExpressions = new System.Windows.Forms.CheckBox();
		this.lbResultsCaption = new System.Windows.Forms.Label();
		this.lvAttributes = new System.Windows.Forms.ListView();
		this.columnHeader2 = new System.Windows.Forms.ColumnHeader();
		this.columnHeader3 = new System.Windows.Forms.ColumnHeader();
		this.columnHeader4 = new System.Windows.Forms.ColumnHeader();
		this.columnHeader5 = new System.Windows.Forms.ColumnHeader();
		this.columnHeader6 = new System.Windows.Forms.ColumnHeader();
		this.m_pPreviewCaption = new System.Windows.Forms.Label();
		this.m_pPreviewTextBox = new System.Windows.Forms.TextBox();
		this.m_pFindButton = new Infragistics.Win.Misc.UltraButton();
		this.btFind = new Infragistics.Win.Misc.UltraButton();
		this.m_pReplaceButton = new Infragistics.Win.Misc.UltraButton();
		this.btReplaceAll = new Infragistics.Win.Misc.UltraButton();
		this.btUndo = new Infragistics.Win.Misc.UltraButton();
		this.btClose = new Infragistics.Win.Misc.UltraButton();
		this.m_pHelp = new Infragistics.Win.Misc.UltraButton();
		this.groupBox1.SuspendLayout();
		this.groupBox2.SuspendLayout();
		this.SuspendLayout();
		//
		// lbLabel, m_pSearchElementCombo
		//
		this.lbLabel.Location = new Point(8, 12);
		this.lbLabel.Size = new Size(90, 16);
		this.lbLabel.Text = "Look &in:";
		this.m_pSearchElementCombo.Location = new Point(100, 8);
		this.m_pSearchElementCombo.Size = new Size(300, 21);
		this.m_pSearchElementCombo.DropDownStyle = Infragistics.Win.DropDownStyle.DropDownList;
		foreach (MainForm.SearchElementOptions option in Enum.GetValues(typeof(MainForm.SearchElementOptions)))
		{
			this.m_pSearchElementCombo.Items.Add(option, EnumDisplayNameAttribute.GetDisplayName(option));
		}
		this.m_pSearchElementCombo.SelectMatchingItem(MainForm.SearchElementOptions.AllElements, 0);
		//
		// m_pStringLabel, m_pStringTextBox
		//
		this.m_pStringLabel.Location = new Point(8, 40);
		this.m_pStringLabel.Size = new Size(90, 16);
		this.m_pStringLabel.Text = "Fi&nd what:";
		this.m_pStringTextBox.Location = new Point(100, 36);
		this.m_pStringTextBox.Size = new Size(300, 21);
		this.m_pStringTextBox.TextChanged += new EventHandler(this.m_pStringTextBox_TextChanged);
		this.m_pStringTextBox.TabIndex = 0;
		//
		// m_pReplaceWithCaption, m_pReplaceComboEditor
		//
		this.m_pReplaceWithCaption.Location = new Point(8, 68);
		this.m_pReplaceWithCaption.Size = new Size(90, 16);
		this.m_pReplaceWithCaption.Text = "Re&place with:";
		this.m_pReplaceComboEditor.Location = new Point(100, 64);
		this.m_pReplaceComboEditor.Size = new Size(300, 21);
		this.m_pReplaceComboEditor.TextChanged += new EventHandler(this.m_pReplaceComboEditor_TextChanged);
		//
		// groupBox1: what is searched
		//
		this.groupBox1.Location = new Point(8, 94);
		this.groupBox1.Size = new Size(260, 112);
		this.groupBox1.Text = "Search";
		SetCheckBox(this.cbMessageLabels, "&Names", 8, 18, 128, true);
		SetCheckBox(this.cbComments, "&Comments", 8, 40, 128, true);
		SetCheckBox(this.cbStereotypes, "&Stereotypes", 8, 62, 128, true);
		SetCheckBox(this.cbDiagramNames, "&Diagram names", 8, 84, 128, true);
		SetCheckBox(this.cbTaggedValues, "&Tagged values", 140, 18, 112, false);
		SetCheckBox(this.cbKeywords, "&Keywords", 140, 40, 112, false);
		SetCheckBox(this.cbDescriptions, "D&escriptions", 140, 62, 112, true);
		this.groupBox1.Controls.AddRange(new Control[] { this.cbMessageLabels, this.cbComments, this.cbStereotypes, this.cbDiagramNames, this.cbTaggedValues, this.cbKeywords, this.cbDescriptions });
		//
		// groupBox2: how it is matched
		//
		this.groupBox2.Location = new Point(276, 94);
		this.groupBox2.Size = new Size(200, 112);
		this.groupBox2.Text = "Options";
		SetCheckBox(this.cbCaseSensitive, "Match c&ase", 8, 18, 184, false);
		SetCheckBox(this.cbWholeWord, "Match &whole word", 8, 40, 184, false);
		SetCheckBox(this.cbRegularExpressions, "Use &regular expressions", 8, 62, 184, false);
		this.groupBox2.Controls.AddRange(new Control[] { this.cbCaseSensitive, this.cbWholeWord, this.cbRegularExpressions });
		//
		// lbResultsCaption, lvAttributes: the matches
		//
		this.lbResultsCaption.Location = new Point(8, 212);
		this.lbResultsCaption.Size = new Size(200, 16);
		this.lbResultsCaption.Text = "Results:";
		this.columnHeader2.Text = "Diagram";
		this.columnHeader2.Width = 90;
		this.columnHeader3.Text = "Element";
		this.columnHeader3.Width = 90;
		this.columnHeader4.Text = "Type";
		this.columnHeader4.Width = 70;
		this.columnHeader5.Text = "Attribute";
		this.columnHeader5.Width = 70;
		this.columnHeader6.Text = "Text";
		this.columnHeader6.Width = 140;
		this.lvAttributes.Columns.AddRange(new ColumnHeader[] { this.columnHeader2, this.columnHeader3, this.columnHeader4, this.columnHeader5, this.columnHeader6 });
		this.lvAttributes.Location = new Point(8, 230);
		this.lvAttributes.Size = new Size(468, 130);
		this.lvAttributes.View = View.Details;
		this.lvAttributes.FullRowSelect = true;
		this.lvAttributes.HideSelection = false;
		this.lvAttributes.MultiSelect = false;
		this.lvAttributes.SelectedIndexChanged += new EventHandler(this.m_pResults_SelectedIndexChanged);
		this.lvAttributes.DoubleClick += new EventHandler(this.btFind_Click);
		//
		// m_pPreviewCaption, m_pPreviewTextBox: the text of the selected match
		//
		this.m_pPreviewCaption.Location = new Point(8, 366);
		this.m_pPreviewCaption.Size = new Size(200, 16);
		this.m_pPreviewCaption.Text = "Preview:";
		this.m_pPreviewTextBox.Location = new Point(8, 384);
		this.m_pPreviewTextBox.Size = new Size(468, 60);
		this.m_pPreviewTextBox.Multiline = true;
		this.m_pPreviewTextBox.ReadOnly = true;
		this.m_pPreviewTextBox.HideSelection = false;
		this.m_pPreviewTextBox.ScrollBars = ScrollBars.Vertical;
		//
		// buttons
		//
		SetButton(this.m_pFindButton, "&Find", 8, new EventHandler(this.m_pFindButton_Click));
		this.m_pFindButton.Enabled = false;
		SetButton(this.btFind, "&Go To", 44, new EventHandler(this.btFind_Click));
		SetButton(this.m_pReplaceButton, "&Replace", 80, new EventHandler(this.m_pReplaceButton_Click));
		this.m_pReplaceButton.Enabled = false;
		SetButton(this.btReplaceAll, "Replace &All", 116, new EventHandler(this.btReplaceAll_Click));
		SetButton(this.btUndo, "&Undo", 152, new EventHandler(this.btUndo_Click));
		this.btUndo.Enabled = false;
		SetButton(this.btClose, "Close", 188, new EventHandler(this.btClose_Click));
		SetButton(this.m_pHelp, "&Help", 224, new EventHandler(this.m_pHelp_Click));
		//
		// SearchReplaceForm
		//
		this.AcceptButton = this.m_pFindButton;
		this.CancelButton = this.btClose;
		this.ClientSize = new Size(580, 452);
		this.Controls.AddRange(new Control[] {
			this.lbLabel, this.m_pSearchElementCombo, this.m_pStringLabel, this.m_pStringTextBox,
			this.m_pReplaceWithCaption, this.m_pReplaceComboEditor, this.groupBox1, this.groupBox2,
			this.lbResultsCaption, this.lvAttributes, this.m_pPreviewCaption, this.m_pPreviewTextBox,
			this.m_pFindButton, this.btFind, this.m_pReplaceButton, this.btReplaceAll, this.btUndo,
			this.btClose, this.m_pHelp });
		this.FormBorderStyle = FormBorderStyle.FixedDialog;
		this.MaximizeBox = false;
		this.MinimizeBox = false;
		this.ShowInTaskbar = false;
		this.StartPosition = FormStartPosition.CenterParent;
		this.Text = "Find and Replace";
		this.HelpRequested += new HelpEventHandler(this.m_pFindAndReplaceDialog_HelpRequested);
		this.groupBox1.ResumeLayout(false);
		this.groupBox2.ResumeLayout(false);
		this.ResumeLayout(false);
	}
	#endregion

	private static void SetCheckBox(CheckBox checkBox, string text, int x, int y, int width, bool check)
	{
		checkBox.Location = new Point(x, y);
		checkBox.Size = new Size(width, 20);
		checkBox.Text = text;
		checkBox.Checked = check;
	}

	private void SetButton(Infragistics.Win.Misc.UltraButton button, string text, int y, EventHandler click)
	{
		button.Location = new Point(490, 8 + y);
		button.Size = new Size(82, 26);
		button.Text = text;
		button.Click += click;
	}
}
