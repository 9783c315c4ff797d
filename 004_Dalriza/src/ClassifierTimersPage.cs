using System;
using System.Drawing;
using System.Windows.Forms;

/// <summary>
/// The classifier editor's page of timers: the timer names its lifelines use, one a line; a box
/// keeps them from following the diagrams.
/// </summary>
public class ClassifierTimersPage : UserControl
{
	private Form m_form;
	private Label m_label = new Label();
	private TextBox m_txtTimers = new TextBox();
	private CheckBox m_chkKeep = new CheckBox();

	public ClassifierTimersPage()
	{
		Text = "Timers";
		m_label.SetBounds(8, 8, 300, 16);
		m_label.Text = "Timers (one a line):";
		m_txtTimers.SetBounds(8, 28, 360, 200);
		m_txtTimers.Multiline = true;
		m_txtTimers.ScrollBars = ScrollBars.Vertical;
		m_txtTimers.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
		m_chkKeep.SetBounds(8, 236, 360, 20);
		m_chkKeep.Text = "Don't update the timers from the diagrams";
		m_chkKeep.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
		Controls.AddRange(new Control[] { m_label, m_txtTimers, m_chkKeep });
	}

	/// <summary>
	/// The classifier's editor window, which holds the classifier the page shows.
	/// </summary>
	public Form Form
	{
		get {return m_form;}
		set {m_form = value;}
	}

	private ClassDefinition Message
	{
		get {return (m_form is ModelElementForm) ? ((ModelElementForm)m_form).GetModel() : null;}
	}

	/// <summary>
	/// Whether the timers are kept as typed here (not updated from the diagrams).
	/// </summary>
	public bool UpdateSetByForm()
	{
		return m_chkKeep.Checked;
	}

	public void UpdateFormControls()
	{
		SetFormControlsTo(Message);
	}

	public void SetFormControlsTo(ClassDefinition message)
	{
		if (message != null)
		{
			m_txtTimers.Text = ModelElementForm.JoinStrings(message.GetTimerNames());
		}
	}

	public void SaveFormControls()
	{
		if (Message != null)
		{
			Message.SetTimersFromText(m_txtTimers.Text);
		}
	}
}
