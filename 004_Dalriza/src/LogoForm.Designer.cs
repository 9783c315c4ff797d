using System.Drawing;
using System.Windows.Forms;

public partial class LogoForm
{
	#region Windows Form Designer generated code
	private void InitializeComponent()
	{
		this.m_UltraPictureBox = new Infragistics.Win.UltraWinEditors.UltraPictureBox();
		this.SuspendLayout();
		//
		// m_UltraPictureBox
		//
		this.m_UltraPictureBox.Dock = DockStyle.Fill;
		this.m_UltraPictureBox.SizeMode = PictureBoxSizeMode.CenterImage;
		//
		// LogoForm
		//
		this.ClientSize = new Size(320, 120);
		this.Controls.Add(this.m_UltraPictureBox);
		this.ResumeLayout(false);
	}
	#endregion
}
