using System;
using System.Drawing;
using System.Windows.Forms;

/// <summary>
/// The classifier editor's page of message attributes: the attribute names the classifier's
/// messages offer, one a line; a box keeps them from following the diagrams.
/// </summary>
public class ClassifierAttributesPage : UserControl
{
	private ClassDefinition m_message;
	private Form m_form;
	private bool m_noClassifier;
	private Label m_label = new Label();
	private TextBox m_txtAttributes = new TextBox();
	private CheckBox m_chkKeep = new CheckBox();

	public ClassifierAttributesPage()
	{
		Text = "Attributes";
		m_label.SetBounds(8, 8, 300, 16);
		m_label.Text = "Message attributes (one a line):";
		m_txtAttributes.SetBounds(8, 28, 360, 200);
		m_txtAttributes.Multiline = true;
		m_txtAttributes.ScrollBars = ScrollBars.Vertical;
		m_txtAttributes.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
		m_chkKeep.SetBounds(8, 236, 360, 20);
		m_chkKeep.Text = "Don't update the attributes from the diagrams";
		m_chkKeep.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
		Controls.AddRange(new Control[] { m_label, m_txtAttributes, m_chkKeep });
	}

	public Form Form
	{
		get {return m_form;}
		set {m_form = value;}
	}

	public void SetMessage(ClassDefinition message)
	{
		m_message = message;
	}

	/// <summary>
	/// With no classifier chosen (the messages apply to all), the attributes are the ones for any sender.
	/// </summary>
	public void SetNoClassifier(bool noClassifier)
	{
		m_noClassifier = noClassifier;
	}

	/// <summary>
	/// Whether the attributes are kept as typed here (not updated from the diagrams).
	/// </summary>
	public bool IsUpdate()
	{
		return m_chkKeep.Checked;
	}

	public void UpdateFormControls()
	{
		if (m_message != null)
		{
			m_txtAttributes.Text = ElementView2.GetTextFromArrayList(m_message.GetMessageAttributeNames(Guid.Empty));
		}
	}

	public void UpdateFormControlsFromMessage(ClassDefinition message)
	{
		m_message = message;
		UpdateFormControls();
	}

	public void SaveFormControls()
	{
		if (m_message != null)
		{
			m_message.SetMessageAttributesFromText(m_txtAttributes.Text, Guid.Empty);
		}
	}
}
