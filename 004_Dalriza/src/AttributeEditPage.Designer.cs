/// <summary>
/// The page's controls in their plainest form: those its code reads and writes, one under the other.
/// </summary>
public partial class AttributeEditPage
{
    public AttributeEditPage()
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
        this.nameEditor = new Infragistics.Win.UltraWinEditors.UltraTextEditor();
        this.nameEditor.Name = "nameEditor";
        this.nameEditor.Location = new System.Drawing.Point(64, 84);
        this.nameEditor.Width = 240;
        this.Controls.Add(this.nameEditor);
        this.nameLabel = new System.Windows.Forms.Label();
        this.nameLabel.Name = "nameLabel";
        this.nameLabel.Location = new System.Drawing.Point(8, 86);
        this.nameLabel.AutoSize = true;
        this.nameLabel.Text = "Name:";
        this.Controls.Add(this.nameLabel);
        this.textLabel = new System.Windows.Forms.Label();
        this.textLabel.Name = "textLabel";
        this.textLabel.Location = new System.Drawing.Point(8, 132);
        this.textLabel.AutoSize = true;
        this.textLabel.Text = "Text:";
        this.Controls.Add(this.textLabel);
        this.textBox = new System.Windows.Forms.TextBox();
        this.textBox.Name = "textBox";
        this.textBox.Location = new System.Drawing.Point(8, 152);
        this.textBox.Width = 240;
        this.textBox.Multiline = true;
        this.textBox.Height = 48;
        this.Controls.Add(this.textBox);
        this.Size = new System.Drawing.Size(316, 214);
    }
}
