using System.Drawing;
using System.Windows.Forms;

/// <summary>
/// The edit page of a note: its text.
/// </summary>
public class NoteInputForm : ElementEditorBase
{
	private Label m_textLabel;
	private TextBox m_textEditor;
	private NoteElement2 m_element;

	public NoteInputForm()
	{
		m_textLabel = new Label();
		m_textLabel.Text = "Text:";
		m_textLabel.Location = new Point(8, 8);
		m_textLabel.AutoSize = true;
		m_textEditor = new TextBox();
		m_textEditor.Location = new Point(8, 28);
		m_textEditor.Width = 240;
		m_textEditor.Multiline = true;
		m_textEditor.Height = 80;
		Controls.Add(m_textLabel);
		Controls.Add(m_textEditor);
	}

	/// <summary>
	/// Shows the element in the page.
	/// </summary>
	public void SetData(NoteElement2 element)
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
		return element != null && element.Element is NoteElement2;
	}

	protected override void StoreModelInformation(Element2 element, EditContext model)
	{
		NoteElement2 target = element as NoteElement2;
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
		return new NoteElement2();
	}
}
