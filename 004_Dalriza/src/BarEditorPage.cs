using System.Drawing;
using System.Windows.Forms;

/// <summary>
/// The edit page of a double bar: its text.
/// </summary>
public class BarEditorPage : ElementEditorBase
{
	private Label m_textLabel;
	private TextBox m_textEditor;
	private BarElement m_element;

	public BarEditorPage()
	{
		m_textLabel = new Label();
		m_textLabel.Text = "Text:";
		m_textLabel.Location = new Point(8, 8);
		m_textLabel.AutoSize = true;
		m_textEditor = new TextBox();
		m_textEditor.Location = new Point(8, 28);
		m_textEditor.Width = 240;
		
		Controls.Add(m_textLabel);
		Controls.Add(m_textEditor);
	}

	/// <summary>
	/// Shows the element in the page.
	/// </summary>
	public void Reload(BarElement element)
	{
		m_element = element;
		m_textEditor.Text = element == null ? string.Empty : element.Text;
	}

	public override void ResetPage()
	{
		m_element = null;
		m_textEditor.Clear();
	}

	protected override bool IsCompatibleElementType(DiagramElementUI element, long itemType)
	{
		return element != null && element.Element is BarElement;
	}

	protected override void StoreModelInformation(Element2 element, EditContext model)
	{
		BarElement target = element as BarElement;
		if (target != null)
		{
			target.Text = m_textEditor.Text;
		}
	}

	protected override void CompleteElementEdit(Element2 element, Element2 previous, EditContext model)
	{
		model.AddCommandAction(new ElementEditCommand(element, previous, Text), true);
	}

	protected override Element2 CreateElementFromItemType(long itemType)
	{
		return new BarElement();
	}
}
