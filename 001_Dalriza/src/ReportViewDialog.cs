using System.Drawing;
using System.Windows.Forms;

/// <summary>
/// Shows the text of an error report, read only.
/// </summary>
public class ReportViewDialog : Form
{
	private TextBox reportTextBox = new TextBox();
	private Button closeButton = new Button();

	public ReportViewDialog()
	{
		reportTextBox.Multiline = true;
		reportTextBox.ReadOnly = true;
		reportTextBox.ScrollBars = ScrollBars.Both;
		reportTextBox.WordWrap = false;
		reportTextBox.Dock = DockStyle.Fill;
		closeButton.Dock = DockStyle.Bottom;
		closeButton.DialogResult = DialogResult.OK;
		closeButton.Text = "OK";
		Controls.Add(reportTextBox);
		Controls.Add(closeButton);
		AcceptButton = closeButton;
		CancelButton = closeButton;
		ShowInTaskbar = false;
		StartPosition = FormStartPosition.CenterParent;
		Size = new Size(500, 400);
	}

	/// <summary>Shows the given report.</summary>
	public void SetReport(string report)
	{
		reportTextBox.Text = report;
	}

	/// <summary>The report shown.</summary>
	public string Report
	{
		get { return reportTextBox.Text; }
	}
}
