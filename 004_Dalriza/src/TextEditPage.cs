using System.Drawing;
using System.Windows.Forms;

/// <summary>
/// The edit page of an element whose only value is its text (a note, a double bar); the subclass names the element type.
/// </summary>
public abstract class TextEditPage : ElementEditorBase
{
	private Label m_textLabel;
	private TextBox m_textEditor;

	protected TextEditPage(bool multiline)
	{
		m_textLabel = new Label();
		m_textLabel.Text = "Text:";
		m_textLabel.Location = new Point(8, 8);
		m_textLabel.AutoSize = true;
		m_textEditor = new TextBox();
		m_textEditor.Location = new Point(8, 28);
		m_textEditor.Width = 240;
		if (multiline)
		{
			m_textEditor.Multiline = true;
			m_textEditor.Height = 80;
		}
		Controls.Add(m_textLabel);
		Controls.Add(m_textEditor);
	}

	/// <summary>
	/// Whether the page edits this element (the element type of the subclass).
	/// </summary>
	protected abstract bool Edits(Element2 element);

	/// <summary>
	/// Shows the element's text in the page.
	/// </summary>
	protected void ShowText(Element2 element)
	{
		m_textEditor.Text = element == null ? string.Empty : element.Text;
	}

	public override void ResetPage()
	{
		m_textEditor.Clear();
	}

	protected override bool IsCompatibleElementType(DiagramElementUI element, long itemType)
	{
		return element != null && Edits(element.Element);
	}

	protected override void StoreModelInformation(Element2 element, EditContext model)
	{
		if (Edits(element))
		{
			element.Text = m_textEditor.Text;
		}
	}

	protected override void CompleteElementEdit(Element2 element, Element2 previous, EditContext model)
	{
		model.AddCommandAction(new ElementEditCommand(element, previous, Text), true);
	}
}
