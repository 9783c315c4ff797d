using System.Drawing;
using System.Windows.Forms;

/// <summary>
/// The edit page of an activation: whether it is active.
/// </summary>
public class ElementInputForm : ElementEditorBase
{
	private Label m_activeLabel;
	private CheckBox m_activeCheckBox;
	private Activation m_element;

	public ElementInputForm()
	{
		m_activeLabel = new Label();
		m_activeLabel.Text = "Activation:";
		m_activeLabel.Location = new Point(8, 8);
		m_activeLabel.AutoSize = true;
		m_activeCheckBox = new CheckBox();
		m_activeCheckBox.Location = new Point(8, 28);
		m_activeCheckBox.Width = 240;
		m_activeCheckBox.Text = "Active";
		Controls.Add(m_activeLabel);
		Controls.Add(m_activeCheckBox);
	}

	/// <summary>
	/// Shows the element in the page.
	/// </summary>
	public void LoadElement(Activation element)
	{
		m_element = element;
		m_activeCheckBox.Checked = element != null && element.IsActive;
	}

	public override void ResetPage()
	{
		m_element = null;
		m_activeCheckBox.Checked = false;
	}

	protected override bool IsCompatibleElementType(DiagramElementUI element, long itemType)
	{
		return element != null && element.Element is Activation;
	}

	protected override void StoreModelInformation(Element2 element, EditContext model)
	{
		Activation target = element as Activation;
		if (target != null)
		{
			target.IsActive = m_activeCheckBox.Checked;
		}
	}

	protected override void CompleteElementEdit(Element2 element, Element2 previous, EditContext model)
	{
		model.AddCommandAction(new ElementEditCommand(element, previous, Text), true);
	}

	protected override Element2 CreateElementFromItemType(long itemType)
	{
		return new Activation();
	}
}
