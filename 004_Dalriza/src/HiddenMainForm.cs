using System.Drawing;
using System.Windows.Forms;

/// <summary>
/// The application's main form: it never shows. It lives as long as the application and owns what
/// has no window of its own, while the model windows come and go.
/// </summary>
public class HiddenMainForm : Form
{
	public HiddenMainForm()
	{
		ShowInTaskbar = false;
		FormBorderStyle = FormBorderStyle.None;
		StartPosition = FormStartPosition.Manual;
		Location = new Point(-32000, -32000);
		Size = new Size(1, 1);
	}
}
