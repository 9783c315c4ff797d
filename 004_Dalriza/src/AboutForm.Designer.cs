using System.Drawing;
using System.Windows.Forms;

public partial class AboutForm
{
	private Label m_infoLabel;
	private LinkLabel link1;
	private Button m_okButton;

	/// <summary>
	/// Adds a paragraph to the information the box shows.
	/// </summary>
	public void AddCustomInfo(string text)
	{
		m_infoLabel.Text = (m_infoLabel.Text.Length == 0) ? text : m_infoLabel.Text + "\n\n" + text;
	}

	#region Windows Form Designer generated code
	private void InitializeComponent()
	{
		this.m_infoLabel = new Label();
		this.link1 = new LinkLabel();
		this.m_okButton = new Button();
		this.SuspendLayout();
		//
		// m_infoLabel
		//
		this.m_infoLabel.Location = new Point(12, 12);
		this.m_infoLabel.Size = new Size(336, 120);
		this.m_infoLabel.Text = Application.ProductName + " " + Application.ProductVersion;
		//
		// link1
		//
		this.link1.Location = new Point(12, 140);
		this.link1.Size = new Size(336, 20);
		this.link1.Text = "Licensing and terms of use";
		this.link1.LinkClicked += new LinkLabelLinkClickedEventHandler(this.link1_LinkClicked);
		//
		// m_okButton
		//
		this.m_okButton.DialogResult = DialogResult.OK;
		this.m_okButton.Location = new Point(273, 170);
		this.m_okButton.Size = new Size(75, 24);
		this.m_okButton.Text = "OK";
		//
		// AboutForm
		//
		this.AcceptButton = this.m_okButton;
		this.CancelButton = this.m_okButton;
		this.ClientSize = new Size(360, 206);
		this.Controls.Add(this.m_infoLabel);
		this.Controls.Add(this.link1);
		this.Controls.Add(this.m_okButton);
		this.Text = "About";
		this.ResumeLayout(false);
	}
	#endregion
}
