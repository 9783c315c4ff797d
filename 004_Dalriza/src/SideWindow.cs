using System;
using System.Drawing;
using System.Windows.Forms;

/// <summary>
/// The small window shown beside a model window on the first run, offering the help to get
/// started; BaseForm is the base of the application's small windows (about, logo).
/// </summary>
public class SideWindow : Form
{
	private LinkLabel m_primaryHelpLink = new LinkLabel();
	private LinkLabel m_secondaryHelpLink = new LinkLabel();

	public SideWindow(Form form)
	{
		Text = "Getting Started";
		FormBorderStyle = FormBorderStyle.FixedToolWindow;
		ShowInTaskbar = false;
		StartPosition = FormStartPosition.Manual;
		ClientSize = new Size(200, 80);

		if (form != null)
		{
			Form topLevel = form.TopLevelControl as Form;
			Owner = (topLevel != null) ? topLevel : form;
			Location = new Point(Owner.Right - Width - 24, Owner.Top + 80);
		}
		else
		{
			StartPosition = FormStartPosition.WindowsDefaultLocation;
		}

		m_primaryHelpLink.SetBounds(12, 12, 176, 20);
		m_primaryHelpLink.Text = "Getting started";
		m_primaryHelpLink.LinkClicked += new LinkLabelLinkClickedEventHandler(PrimaryHelp_LinkClicked);
		m_secondaryHelpLink.SetBounds(12, 44, 176, 20);
		m_secondaryHelpLink.Text = "Help";
		m_secondaryHelpLink.LinkClicked += new LinkLabelLinkClickedEventHandler(SecondaryHelp_LinkClicked);
		Controls.AddRange(new Control[] { m_primaryHelpLink, m_secondaryHelpLink });
	}

	private void PrimaryHelp_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
	{
		if (ErrorReporter.Instance.PrimaryHelpHandler != null)
		{
			ErrorReporter.Instance.PrimaryHelpHandler();
		}
	}

	private void SecondaryHelp_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
	{
		if (ErrorReporter.Instance.SecondaryHelpHandler != null)
		{
			ErrorReporter.Instance.SecondaryHelpHandler();
		}
	}

	/// <summary>
	/// The base of the application's small fixed windows.
	/// </summary>
	public class BaseForm : Form
	{
		public BaseForm()
		{
			FormBorderStyle = FormBorderStyle.FixedDialog;
			StartPosition = FormStartPosition.CenterParent;
			MaximizeBox = false;
			MinimizeBox = false;
			ShowInTaskbar = false;
		}
	}
}
