/// <summary>
/// The page's controls in their plainest form: those its code reads and writes, one under the other.
/// </summary>
public partial class OperationEditPage
{
    public OperationEditPage()
    {
        InitializeComponent();
    }

    private void InitializeComponent()
    {
        CreateComboEditors();
        this.blockTextLabel = new System.Windows.Forms.Label();
        this.blockTextLabel.Name = "blockTextLabel";
        this.blockTextLabel.Location = new System.Drawing.Point(8, 38);
        this.blockTextLabel.AutoSize = true;
        this.blockTextLabel.Text = "Block Text:";
        this.Controls.Add(this.blockTextLabel);
        this.leftRadioButton = new System.Windows.Forms.RadioButton();
        this.leftRadioButton.Name = "leftRadioButton";
        this.leftRadioButton.Location = new System.Drawing.Point(8, 84);
        this.leftRadioButton.Width = 240;
        this.leftRadioButton.Text = "Left";
        this.Controls.Add(this.leftRadioButton);
        this.rightRadioButton = new System.Windows.Forms.RadioButton();
        this.rightRadioButton.Name = "rightRadioButton";
        this.rightRadioButton.Location = new System.Drawing.Point(8, 112);
        this.rightRadioButton.Width = 240;
        this.rightRadioButton.Text = "Right";
        this.Controls.Add(this.rightRadioButton);
        this.primaryCheckBox = new System.Windows.Forms.CheckBox();
        this.primaryCheckBox.Name = "primaryCheckBox";
        this.primaryCheckBox.Location = new System.Drawing.Point(8, 140);
        this.primaryCheckBox.Width = 240;
        this.primaryCheckBox.Text = "Primary";
        this.Controls.Add(this.primaryCheckBox);
        this.lengthLabel = new System.Windows.Forms.Label();
        this.lengthLabel.Name = "lengthLabel";
        this.lengthLabel.Location = new System.Drawing.Point(8, 278);
        this.lengthLabel.AutoSize = true;
        this.lengthLabel.Text = "Length:";
        this.Controls.Add(this.lengthLabel);
        this.offsetLabel = new System.Windows.Forms.Label();
        this.offsetLabel.Name = "offsetLabel";
        this.offsetLabel.Location = new System.Drawing.Point(8, 306);
        this.offsetLabel.AutoSize = true;
        this.offsetLabel.Text = "Offset:";
        this.Controls.Add(this.offsetLabel);
        this.secondaryCheckBox = new System.Windows.Forms.CheckBox();
        this.secondaryCheckBox.Name = "secondaryCheckBox";
        this.secondaryCheckBox.Location = new System.Drawing.Point(8, 208);
        this.secondaryCheckBox.Width = 240;
        this.secondaryCheckBox.Text = "Secondary";
        this.Controls.Add(this.secondaryCheckBox);
        this.documentationLabel = new System.Windows.Forms.Label();
        this.documentationLabel.Name = "documentationLabel";
        this.documentationLabel.Location = new System.Drawing.Point(8, 334);
        this.documentationLabel.AutoSize = true;
        this.documentationLabel.Text = "Documentation:";
        this.Controls.Add(this.documentationLabel);
        this.sourceLabel = new System.Windows.Forms.Label();
        this.sourceLabel.Name = "sourceLabel";
        this.sourceLabel.Location = new System.Drawing.Point(8, 10);
        this.sourceLabel.AutoSize = true;
        this.sourceLabel.Text = "Source:";
        this.Controls.Add(this.sourceLabel);
        this.lengthEditor = new Infragistics.Win.UltraWinEditors.UltraTextEditor();
        this.lengthEditor.Name = "lengthEditor";
        this.lengthEditor.Location = new System.Drawing.Point(108, 276);
        this.lengthEditor.Width = 240;
        this.Controls.Add(this.lengthEditor);
        this.offsetEditor = new Infragistics.Win.UltraWinEditors.UltraTextEditor();
        this.offsetEditor.Name = "offsetEditor";
        this.offsetEditor.Location = new System.Drawing.Point(108, 304);
        this.offsetEditor.Width = 240;
        this.Controls.Add(this.offsetEditor);
        this.documentationEditor = new Infragistics.Win.UltraWinEditors.UltraTextEditor();
        this.documentationEditor.Name = "documentationEditor";
        this.documentationEditor.Location = new System.Drawing.Point(108, 332);
        this.documentationEditor.Width = 240;
        this.Controls.Add(this.documentationEditor);
        this.optionalCheckBox = new System.Windows.Forms.CheckBox();
        this.optionalCheckBox.Name = "optionalCheckBox";
        this.optionalCheckBox.Location = new System.Drawing.Point(8, 360);
        this.optionalCheckBox.Width = 240;
        this.optionalCheckBox.Text = "Optional";
        this.Controls.Add(this.optionalCheckBox);
        this.Size = new System.Drawing.Size(360, 396);
    }
}
