/// <summary>
/// The page's controls in their plainest form: those its code reads and writes, one under the other.
/// </summary>
public partial class ActionEditorPanel
{
    public ActionEditorPanel()
    {
        InitializeComponent();
    }

    private void InitializeComponent()
    {
        CreateComboEditors();
        this.sourceLabel = new System.Windows.Forms.Label();
        this.sourceLabel.Name = "sourceLabel";
        this.sourceLabel.Location = new System.Drawing.Point(8, 10);
        this.sourceLabel.AutoSize = true;
        this.sourceLabel.Text = "Source:";
        this.Controls.Add(this.sourceLabel);
        this.actionLabel = new System.Windows.Forms.Label();
        this.actionLabel.Name = "actionLabel";
        this.actionLabel.Location = new System.Drawing.Point(8, 38);
        this.actionLabel.AutoSize = true;
        this.actionLabel.Text = "Action:";
        this.Controls.Add(this.actionLabel);
        this.alignCheckBox = new System.Windows.Forms.CheckBox();
        this.alignCheckBox.Name = "alignCheckBox";
        this.alignCheckBox.Location = new System.Drawing.Point(8, 104);
        this.alignCheckBox.Width = 240;
        this.alignCheckBox.Text = "Align";
        this.Controls.Add(this.alignCheckBox);
        this.triggerComments = new System.Windows.Forms.TextBox();
        this.triggerComments.Name = "triggerComments";
        this.triggerComments.Location = new System.Drawing.Point(108, 132);
        this.triggerComments.Width = 240;
        this.triggerComments.Multiline = true;
        this.triggerComments.Height = 48;
        this.Controls.Add(this.triggerComments);
        this.documentationLabel = new System.Windows.Forms.Label();
        this.documentationLabel.Name = "documentationLabel";
        this.documentationLabel.Location = new System.Drawing.Point(8, 134);
        this.documentationLabel.AutoSize = true;
        this.documentationLabel.Text = "Documentation:";
        this.Controls.Add(this.documentationLabel);
        this.secondaryOptionCheckBox = new System.Windows.Forms.CheckBox();
        this.secondaryOptionCheckBox.Name = "secondaryOptionCheckBox";
        this.secondaryOptionCheckBox.Location = new System.Drawing.Point(8, 206);
        this.secondaryOptionCheckBox.Width = 240;
        this.secondaryOptionCheckBox.Text = "Secondary Option";
        this.Controls.Add(this.secondaryOptionCheckBox);
        this.Size = new System.Drawing.Size(360, 242);
    }
}
