/*
 * Lets the user pick an element kind from a list of descriptors and give the new element a name,
 * and it exposes the choice through read-only properties. The constructor chooses a starting
 * descriptor and a numbered default name. OnLoad fills the list and reselects that descriptor.
 * Each later selection or activation in the list goes through ApplyItem, which resets the template
 * and category fields and enables controls according to the descriptor. ApplyItem renumbers the
 * name only while the user has not edited it, which it detects by comparing the text with
 * defaultName.
 */
using System;
using System.ComponentModel;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;
using Dalriza;

/// <summary>
/// Dialog for choosing the kind and name of a new element.
/// </summary>
public partial class NewItemDialog : Form
{
    private ListView elementListView;
    private Label typeLabel;
    private Label nameLabel;
    private TextBox nameTextBox;
    private Label templateLabel;
    private TextBox templateTextBox;
    private TextBox categoryTextBox;
    private Button selectTemplateButton;
    private Button clearTemplateButton;
    private RadioButton firstChoiceRadioButton;
    private RadioButton secondChoiceRadioButton;
    private SeparatorBar separatorBar;
    private Button okButton;
    private Button cancelButton;
    /// <summary>
    /// Required designer variable.
    /// </summary>
    private System.ComponentModel.Container components = null;
    /// <summary>
    /// Every descriptor the dialog offers, in list order; OnLoad builds one list entry per element.
    /// </summary>
    private ArrayList descriptors;
    private ElementDescriptor selectedItem;
    /// <summary>
    /// True only when the caller passed a type; SetVisibleCore then focuses the name box instead of
    /// the list.
    /// </summary>
    private bool typeSpecified = false;
    private string defaultName = string.Empty;
    private int itemNumber = 1;
    private ModelNode currentValue = null;
    private bool firstShow = true;
    private ModelNode parentNode;

    /// <summary>
    /// Initializes a new instance of the NewItemDialog class.
    /// </summary>
    public NewItemDialog(Type type, int orderSum, DiagramModel editorDataModel, ModelNode palettizableRuleSet)
    {
        this.InitializeComponent();
        this.descriptors = DiagramModel.GetElementDescriptors();
        this.diagramModel = editorDataModel;
        // With no rule set given, the model itself becomes the parent node.
        if (palettizableRuleSet == null) { palettizableRuleSet = editorDataModel; }
        this.parentNode = palettizableRuleSet;
        if (type != null)
        {
            this.typeSpecified = true;
            // The first descriptor whose Matches accepts the type wins; if none matches, the first
            // descriptor is used as a fallback below.
            foreach (ElementDescriptor item in this.descriptors)
            {
                if (item.Matches(type))
                {
                    this.selectedItem = item;
                    break;
                }
            }
        }
        // orderSum only ends up in the name when there are no descriptors, because otherwise the
        // number is recomputed from the model.
        this.itemNumber = orderSum;
        if ((this.selectedItem == null) && (this.descriptors.Count > 0)) { this.selectedItem = (ElementDescriptor)this.descriptors[0]; }
        if (this.selectedItem != null)
        {
            // The number is one past the count of matching children, so with 2 existing children
            // of a kind named Box the name becomes Box3; Math.Max keeps it at 1 or more.
            this.itemNumber = Math.Max(1, this.diagramModel.GetMatchingChildCount(this.selectedItem.ControlType) + 1);
            this.nameTextBox.Text = this.selectedItem.Name + this.itemNumber.ToString();
        }
        else
        {
            this.nameTextBox.Text = StringDecoder.DecodeString("\u0013.?7") + this.itemNumber.ToString();
        }
        // Recorded before ApplyItem runs, so ApplyItem sees the name as untouched and may renumber
        // it.
        this.defaultName = this.nameTextBox.Text;
        if (this.selectedItem != null) { this.ApplyItem(this.selectedItem); }
    }

    /// <summary>
    /// Called for every new selection, so it must reset per-descriptor state: the chosen template
    /// (currentValue) and its text are cleared each time.
    /// </summary>
    protected void ApplyItem(ElementDescriptor paletteItem)
    {
        this.categoryTextBox.Text = paletteItem.Category;
        this.currentValue = null;
        this.templateTextBox.Clear();
        this.templateTextBox.Enabled = paletteItem.DefaultActive;
        this.selectTemplateButton.Enabled = paletteItem.DefaultActive;
        this.clearTemplateButton.Enabled = paletteItem.DefaultActive;
        this.firstChoiceRadioButton.Enabled = paletteItem.DefaultInsert;
        this.secondChoiceRadioButton.Enabled = paletteItem.DefaultInsert;
        this.itemNumber = Math.Max(1, this.diagramModel.GetMatchingChildCount(paletteItem.ControlType) + 1);
        // A name the user has edited is kept; only a name still equal to the last generated one is
        // replaced, and defaultName follows the new value.
        if (this.nameTextBox.Text == this.defaultName)
        {
            string text = paletteItem.Name + this.itemNumber.ToString();
            // The text is assigned only when it differs, which avoids a needless TextChanged
            // event.
            if (text != this.nameTextBox.Text) { this.nameTextBox.Text = text; }
            this.defaultName = text;
        }
        this.selectedItem = paletteItem;
    }

    protected override void OnLoad(EventArgs e)
    {
        base.OnLoad(e);
        this.elementListView.BeginUpdate();
        this.elementListView.Items.Clear();
        // Counts only the images actually added, so each entry's image index matches its image's
        // position in the list.
        int imageKey = 0;
        this.elementListView.SmallImageList = new ImageList();
        this.elementListView.SmallImageList.Images.Clear();
        Image image;
        ListViewItem listItem;
        foreach (ElementDescriptor paletteItem in this.descriptors)
        {
            image = paletteItem.Image;
            if (image != null)
            {
                this.elementListView.SmallImageList.Images.Add(paletteItem.Image);
                listItem = new ListViewItem(paletteItem.Name, imageKey);
                listItem.Tag = paletteItem;
                this.elementListView.Items.Add(listItem);
                imageKey++;
            }
            else
            {
                listItem = new ListViewItem(paletteItem.Name);
                listItem.Tag = paletteItem;
                this.elementListView.Items.Add(listItem);
            }
            // Reselects the descriptor chosen in the constructor, since the list starts with
            // nothing selected.
            if (paletteItem == this.selectedItem)
            {
                listItem.Selected = true;
                listItem.Focused = true;
            }
        }
        this.elementListView.EndUpdate();
    }

    protected override bool ProcessDialogKey(Keys keyData)
    {
        // When the helper reports that it handled the key, the key is consumed and normal dialog
        // handling is skipped.
        if (ControlHooks.AdjustSelectionWithArrowKeysInListView(this, keyData)) { return true; }
        return base.ProcessDialogKey(keyData);
    }

    protected override void Dispose(bool disposing)
    {
        if (disposing)
        {
            if (this.components != null) { this.components.Dispose(); }
        }
        base.Dispose(disposing);
    }

    protected override void SetVisibleCore(bool value)
    {
        // The base call runs first so the form is visible before a child control is focused.
        base.SetVisibleCore(value);
        // Runs only on the first time the form is shown; later show or hide calls leave focus
        // alone.
        if (this.firstShow)
        {
            if (value)
            {
                this.firstShow = false;
                // When the kind is already settled (a type was passed or only one entry exists),
                // the name box gets focus with its text selected so typing replaces it.
                if (this.typeSpecified || (this.elementListView.Items.Count == 1))
                {
                    this.nameTextBox.Focus();
                    this.nameTextBox.SelectAll();
                }
                else
                {
                    this.elementListView.Focus();
                }
            }
        }
    }

    /// <summary>
    /// The setter changes only the field; it does not update the list or call ApplyItem.
    /// </summary>
    public ElementDescriptor SelectedItem
    {
        get { return this.selectedItem; }
        set { this.selectedItem = value; }
    }

    public string NameText
    {
        get { return this.nameTextBox.Text; }
        // A null value is stored as an empty string, so the getter never returns null.
        set { this.nameTextBox.Text = value != null ? value : string.Empty; }
    }

    public ModelNode CurrentValue
    {
        get { return this.currentValue; }
    }

    public bool IsFirstChoiceChecked
    {
        get { return this.firstChoiceRadioButton.Checked; }
    }

    public bool IsSecondChoiceChecked
    {
        get { return this.secondChoiceRadioButton.Checked; }
    }

    /// <summary>
    /// Required method for Designer support - do not modify
    /// the contents of this method with the code editor.
    /// </summary>
    private void InitializeComponent()
    {
        this.elementListView = new ListView();
        this.typeLabel = new Label();
        this.nameLabel = new Label();
        this.nameTextBox = new TextBox();
        this.templateLabel = new Label();
        this.templateTextBox = new TextBox();
        this.categoryTextBox = new TextBox();
        this.selectTemplateButton = new Button();
        this.clearTemplateButton = new Button();
        this.firstChoiceRadioButton = new RadioButton();
        this.secondChoiceRadioButton = new RadioButton();
        this.separatorBar = new SeparatorBar();
        this.okButton = new Button();
        this.cancelButton = new Button();
        base.SuspendLayout();
        //
        // elementListView
        //
        this.elementListView.Anchor = AnchorStyles.Left | AnchorStyles.Right | AnchorStyles.Top;
        this.elementListView.HideSelection = false;
        this.elementListView.Location = new Point(8, 24);
        this.elementListView.Name = StringDecoder.DecodeString("7\u000E#*?\u00163).\u000C3?-");
        this.elementListView.Size = new Size(456, 136);
        this.elementListView.TabIndex = 1;
        this.elementListView.View = System.Windows.Forms.View.List;
        this.elementListView.ItemActivate += new System.EventHandler(this.OnListItemActivate);
        this.elementListView.SelectedIndexChanged += new EventHandler(this.OnListSelectedIndexChanged);
        //
        // typeLabel
        //
        this.typeLabel.Location = new Point(8, 0);
        this.typeLabel.Name = StringDecoder.DecodeString("");
        this.typeLabel.Size = new Size(40, 23);
        this.typeLabel.TabIndex = 0;
        this.typeLabel.Text = StringDecoder.DecodeString("|\u000E#*?`");
        this.typeLabel.TextAlign = ContentAlignment.MiddleLeft;
        //
        // nameLabel
        //
        this.nameLabel.Location = new Point(8, 192);
        this.nameLabel.Name = StringDecoder.DecodeString("");
        this.nameLabel.Size = new Size(40, 20);
        this.nameLabel.TabIndex = 3;
        this.nameLabel.Text = StringDecoder.DecodeString("|\u0014;7?`");
        this.nameLabel.TextAlign = ContentAlignment.MiddleLeft;
        //
        // nameTextBox
        //
        this.nameTextBox.Location = new Point(64, 192);
        this.nameTextBox.Name = StringDecoder.DecodeString("7\u0014;7?\u001F>3.5(");
        this.nameTextBox.Size = new Size(400, 20);
        this.nameTextBox.TabIndex = 4;
        this.nameTextBox.Text = StringDecoder.DecodeString("");
        this.nameTextBox.TextChanged += new EventHandler(this.OnNameTextChanged);
        //
        // templateLabel
        //
        this.templateLabel.Location = new Point(8, 224);
        this.templateLabel.Name = StringDecoder.DecodeString("");
        this.templateLabel.Size = new Size(56, 20);
        this.templateLabel.TabIndex = 5;
        this.templateLabel.Text = StringDecoder.DecodeString("\u000E?7*|6;.?`");
        this.templateLabel.TextAlign = ContentAlignment.MiddleLeft;
        //
        // templateTextBox
        //
        this.templateTextBox.Location = new Point(64, 224);
        this.templateTextBox.Name = StringDecoder.DecodeString("7\u000E?7*6;.?\u001F>3.5(");
        this.templateTextBox.ReadOnly = true;
        this.templateTextBox.Size = new Size(224, 20);
        this.templateTextBox.TabIndex = 6;
        this.templateTextBox.TabStop = false;
        this.templateTextBox.Text = StringDecoder.DecodeString("");
        //
        // categoryTextBox
        //
        this.categoryTextBox.Location = new Point(8, 160);
        this.categoryTextBox.Name = StringDecoder.DecodeString("7\u001E?)9(3*.354\u001F>3.5(");
        this.categoryTextBox.ReadOnly = true;
        this.categoryTextBox.Size = new Size(456, 20);
        this.categoryTextBox.TabIndex = 2;
        this.categoryTextBox.TabStop = false;
        this.categoryTextBox.Text = StringDecoder.DecodeString("");
        //
        // selectTemplateButton
        //
        this.selectTemplateButton.Enabled = false;
        this.selectTemplateButton.FlatStyle = FlatStyle.System;
        this.selectTemplateButton.Location = new Point(296, 224);
        this.selectTemplateButton.Name = StringDecoder.DecodeString("7\t?6?9.\u0018/..54");
        this.selectTemplateButton.TabIndex = 7;
        this.selectTemplateButton.Text = StringDecoder.DecodeString("|\t?6?9.ttt");
        this.selectTemplateButton.Click += new System.EventHandler(this.OnSelectTemplateClick);
        //
        // clearTemplateButton
        //
        this.clearTemplateButton.Enabled = false;
        this.clearTemplateButton.FlatStyle = FlatStyle.System;
        this.clearTemplateButton.Location = new Point(384, 224);
        this.clearTemplateButton.Name = StringDecoder.DecodeString("7\u00196?;(\u0018/..54");
        this.clearTemplateButton.TabIndex = 8;
        this.clearTemplateButton.Text = StringDecoder.DecodeString("|\u00196?;(");
        this.clearTemplateButton.Click += new System.EventHandler(this.OnClearTemplateClick);
        //
        // firstChoiceRadioButton
        //
        this.firstChoiceRadioButton.Checked = true;
        this.firstChoiceRadioButton.Enabled = false;
        this.firstChoiceRadioButton.FlatStyle = FlatStyle.System;
        this.firstChoiceRadioButton.Location = new Point(144, 256);
        this.firstChoiceRadioButton.Name = StringDecoder.DecodeString("7\u0012?;>?(\u001546#\u0008;>35");
        this.firstChoiceRadioButton.TabIndex = 9;
        this.firstChoiceRadioButton.TabStop = true;
        this.firstChoiceRadioButton.Text = StringDecoder.DecodeString("|\u0012?;>?(z\u001546#");
        //
        // secondChoiceRadioButton
        //
        this.secondChoiceRadioButton.Enabled = false;
        this.secondChoiceRadioButton.FlatStyle = FlatStyle.System;
        this.secondChoiceRadioButton.Location = new Point(248, 256);
        this.secondChoiceRadioButton.Name = StringDecoder.DecodeString("7\u0012?;>?(\u001B4>\u00185>#\u0008;>35");
        this.secondChoiceRadioButton.Size = new Size(120, 24);
        this.secondChoiceRadioButton.TabIndex = 10;
        this.secondChoiceRadioButton.Text = StringDecoder.DecodeString("");
        //
        // separatorBar
        //
        this.separatorBar.Location = new Point(8, 280);
        this.separatorBar.Name = StringDecoder.DecodeString("7\t?*;(;.5(");
        this.separatorBar.Orientation = SeparatorBarOrientation.Horizontal;
        this.separatorBar.Size = new Size(456, 8);
        this.separatorBar.TabIndex = 11;
        this.separatorBar.TabStop = false;
        //
        // okButton
        //
        this.okButton.DialogResult = DialogResult.OK;
        this.okButton.FlatStyle = FlatStyle.System;
        this.okButton.Location = new Point(144, 296);
        this.okButton.Name = StringDecoder.DecodeString("7\u00151\u0018/..54");
        this.okButton.TabIndex = 12;
        this.okButton.Text = StringDecoder.DecodeString("\u0015\u0011");
        //
        // cancelButton
        //
        this.cancelButton.DialogResult = DialogResult.Cancel;
        this.cancelButton.FlatStyle = FlatStyle.System;
        this.cancelButton.Location = new Point(256, 296);
        this.cancelButton.Name = StringDecoder.DecodeString("7\u0019;49?6\u0018/..54");
        this.cancelButton.TabIndex = 13;
        this.cancelButton.Text = StringDecoder.DecodeString("\u0019;49?6");

        //
        // NewItemDialog
        //
        this.AcceptButton = this.okButton;
        this.AutoScaleBaseSize = new Size(5, 13);
        this.CancelButton = this.cancelButton;
        this.ClientSize = new Size(474, 325);
        this.Controls.Add(this.cancelButton);
        this.Controls.Add(this.okButton);
        this.Controls.Add(this.separatorBar);
        this.Controls.Add(this.secondChoiceRadioButton);
        this.Controls.Add(this.firstChoiceRadioButton);
        this.Controls.Add(this.clearTemplateButton);
        this.Controls.Add(this.selectTemplateButton);
        this.Controls.Add(this.categoryTextBox);
        this.Controls.Add(this.templateTextBox);
        this.Controls.Add(this.nameTextBox);
        this.Controls.Add(this.templateLabel);
        this.Controls.Add(this.nameLabel);
        this.Controls.Add(this.typeLabel);
        this.Controls.Add(this.elementListView);

        this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
        this.MaximizeBox = false;
        this.MinimizeBox = false;
        this.Name = StringDecoder.DecodeString("\u0014?-\u0013.?7\u001E3;65=");
        this.ShowInTaskbar = false;
        this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
        this.Text = StringDecoder.DecodeString("\u0014?-z\u0013.?7");
        this.HelpRequested += new System.Windows.Forms.HelpEventHandler(this.OnHelpRequested);
        base.ResumeLayout(false);
    }

    /// <summary>
    /// Activation (for example a double-click or Enter) takes the same path as a selection change
    /// and applies the first selected descriptor.
    /// </summary>
    private void OnListItemActivate(object sender, EventArgs e)
    {
        if (this.elementListView.SelectedItems.Count > 0)
        {
            ElementDescriptor paletteItem = this.elementListView.SelectedItems[0].Tag as ElementDescriptor;
            if (paletteItem != null) { this.ApplyItem(paletteItem); }
        }
    }

    private void OnClearTemplateClick(object sender, EventArgs e)
    {
        this.currentValue = null;
        this.templateTextBox.Clear();
    }

    private void OnNameTextChanged(object sender, EventArgs e)
    {
        // OK stays disabled while the name is empty, so the dialog cannot be accepted without a
        // name.
        this.okButton.Enabled = this.nameTextBox.Text.Length > 0;
    }

    private void OnListSelectedIndexChanged(object sender, EventArgs e)
    {
        if (this.elementListView.SelectedItems.Count > 0)
        {
            ElementDescriptor paletteItem = this.elementListView.SelectedItems[0].Tag as ElementDescriptor;
            if (paletteItem != null) { this.ApplyItem(paletteItem); }
        }
    }

    private void OnHelpRequested(object sender, HelpEventArgs hlpevent)
    {
        // The default help topic, replaced below when the selected kind derives from ActionItem.
        string helpTopic = StringDecoder.DecodeString("\u001E\u000E\u0019(?;.34=;\u0014?-\u001E3;=(;7");
        if (this.elementListView.SelectedItems.Count > 0)
        {
            ElementDescriptor paletteItem = this.elementListView.SelectedItems[0].Tag as ElementDescriptor;
            // IsAssignableFrom also matches ActionItem subclasses, not only ActionItem itself.
            if ((paletteItem != null) && (typeof(ActionItem)).IsAssignableFrom(paletteItem.ControlType))
            {
                helpTopic = StringDecoder.DecodeString("\u00196;))3<3?(\u001F\"*65(?(\u0014?-\u00196;))3<3?");
            }
        }
        ErrorReporter.Instance.GetHelp(helpTopic);
    }
}
