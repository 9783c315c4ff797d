/// <summary>
/// The page's controls in their plainest form: those its code reads and writes, one under the other.
/// </summary>
public partial class MessagePropertiesPage
{
	public MessagePropertiesPage()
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
		this.destinationLabel = new System.Windows.Forms.Label();
		this.destinationLabel.Name = "destinationLabel";
		this.destinationLabel.Location = new System.Drawing.Point(8, 38);
		this.destinationLabel.AutoSize = true;
		this.destinationLabel.Text = "Destination:";
		this.Controls.Add(this.destinationLabel);
		this.nameLabel = new System.Windows.Forms.Label();
		this.nameLabel.Name = "nameLabel";
		this.nameLabel.Location = new System.Drawing.Point(8, 66);
		this.nameLabel.AutoSize = true;
		this.nameLabel.Text = "Name:";
		this.Controls.Add(this.nameLabel);
		this.attributesLabel = new System.Windows.Forms.Label();
		this.attributesLabel.Name = "attributesLabel";
		this.attributesLabel.Location = new System.Drawing.Point(8, 94);
		this.attributesLabel.AutoSize = true;
		this.attributesLabel.Text = "Attributes:";
		this.Controls.Add(this.attributesLabel);
		this.documentationLabel = new System.Windows.Forms.Label();
		this.documentationLabel.Name = "documentationLabel";
		this.documentationLabel.Location = new System.Drawing.Point(8, 144);
		this.documentationLabel.AutoSize = true;
		this.documentationLabel.Text = "Documentation:";
		this.Controls.Add(this.documentationLabel);
		this.documentationBox = new System.Windows.Forms.TextBox();
		this.documentationBox.Name = "documentationBox";
		this.documentationBox.Location = new System.Drawing.Point(8, 164);
		this.documentationBox.Width = 240;
		this.documentationBox.Multiline = true;
		this.documentationBox.Height = 48;
		this.Controls.Add(this.documentationBox);
		this.synchronousCheckBox = new System.Windows.Forms.CheckBox();
		this.synchronousCheckBox.Name = "synchronousCheckBox";
		this.synchronousCheckBox.Location = new System.Drawing.Point(8, 218);
		this.synchronousCheckBox.Width = 240;
		this.synchronousCheckBox.Text = "Synchronous";
		this.Controls.Add(this.synchronousCheckBox);
		this.asynchronousCheckBox = new System.Windows.Forms.CheckBox();
		this.asynchronousCheckBox.Name = "asynchronousCheckBox";
		this.asynchronousCheckBox.Location = new System.Drawing.Point(8, 246);
		this.asynchronousCheckBox.Width = 240;
		this.asynchronousCheckBox.Text = "Asynchronous";
		this.Controls.Add(this.asynchronousCheckBox);
		this.returnableCheckBox = new System.Windows.Forms.CheckBox();
		this.returnableCheckBox.Name = "returnableCheckBox";
		this.returnableCheckBox.Location = new System.Drawing.Point(8, 274);
		this.returnableCheckBox.Width = 240;
		this.returnableCheckBox.Text = "Returnable";
		this.Controls.Add(this.returnableCheckBox);
		this.embeddedReturnCheckBox = new System.Windows.Forms.CheckBox();
		this.embeddedReturnCheckBox.Name = "embeddedReturnCheckBox";
		this.embeddedReturnCheckBox.Location = new System.Drawing.Point(8, 302);
		this.embeddedReturnCheckBox.Width = 240;
		this.embeddedReturnCheckBox.Text = "Embedded Return";
		this.Controls.Add(this.embeddedReturnCheckBox);
		this.returnTextLabel = new System.Windows.Forms.Label();
		this.returnTextLabel.Name = "returnTextLabel";
		this.returnTextLabel.Location = new System.Drawing.Point(8, 330);
		this.returnTextLabel.AutoSize = true;
		this.returnTextLabel.Text = "Return Text:";
		this.Controls.Add(this.returnTextLabel);
		this.returnTextBox = new System.Windows.Forms.TextBox();
		this.returnTextBox.Name = "returnTextBox";
		this.returnTextBox.Location = new System.Drawing.Point(8, 350);
		this.returnTextBox.Width = 240;
		this.Controls.Add(this.returnTextBox);
		this.Size = new System.Drawing.Size(300, 386);
	}
}
