/// <summary>
/// The page's controls in their plainest form: those its code reads and writes, one under the other.
/// </summary>
public partial class TimerEditPanel
{
	public TimerEditPanel()
	{
		InitializeComponent();
	}

	private void InitializeComponent()
	{
		CreateComboEditors();
		this.nameLabel = new System.Windows.Forms.Label();
		this.nameLabel.Name = "nameLabel";
		this.nameLabel.Location = new System.Drawing.Point(8, 38);
		this.nameLabel.AutoSize = true;
		this.nameLabel.Text = "Name:";
		this.Controls.Add(this.nameLabel);
		this.valueLabel = new System.Windows.Forms.Label();
		this.valueLabel.Name = "valueLabel";
		this.valueLabel.Location = new System.Drawing.Point(8, 84);
		this.valueLabel.AutoSize = true;
		this.valueLabel.Text = "Value:";
		this.Controls.Add(this.valueLabel);
		this.valueTextBox = new System.Windows.Forms.TextBox();
		this.valueTextBox.Name = "valueTextBox";
		this.valueTextBox.Location = new System.Drawing.Point(8, 104);
		this.valueTextBox.Width = 240;
		this.Controls.Add(this.valueTextBox);
		this.documentationLabel = new System.Windows.Forms.Label();
		this.documentationLabel.Name = "documentationLabel";
		this.documentationLabel.Location = new System.Drawing.Point(8, 132);
		this.documentationLabel.AutoSize = true;
		this.documentationLabel.Text = "Documentation:";
		this.Controls.Add(this.documentationLabel);
		this.documentationTextBox = new System.Windows.Forms.TextBox();
		this.documentationTextBox.Name = "documentationTextBox";
		this.documentationTextBox.Location = new System.Drawing.Point(8, 152);
		this.documentationTextBox.Width = 240;
		this.documentationTextBox.Multiline = true;
		this.documentationTextBox.Height = 48;
		this.Controls.Add(this.documentationTextBox);
		this.optionCheckBox = new System.Windows.Forms.CheckBox();
		this.optionCheckBox.Name = "optionCheckBox";
		this.optionCheckBox.Location = new System.Drawing.Point(8, 206);
		this.optionCheckBox.Width = 240;
		this.optionCheckBox.Text = "Option";
		this.Controls.Add(this.optionCheckBox);
		this.sourceLabel = new System.Windows.Forms.Label();
		this.sourceLabel.Name = "sourceLabel";
		this.sourceLabel.Location = new System.Drawing.Point(8, 10);
		this.sourceLabel.AutoSize = true;
		this.sourceLabel.Text = "Source:";
		this.Controls.Add(this.sourceLabel);
		this.Size = new System.Drawing.Size(276, 242);
	}
}
