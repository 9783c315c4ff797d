using System;
using System.Drawing;
using System.Reflection;
using System.Windows.Forms;

/// <summary>
/// Hosts the edit page of a diagram element: shows the element in the page that edits its view's
/// kind and, on OK, hands the page's values to the element through the page (HandleEnterRequest).
/// </summary>
public class ElementEditForm : Form
{
	// The pages, each asked in turn whether it edits a view.
	private static readonly Type[] s_pageTypes = new Type[] {typeof(ActionEditorPanel), typeof(AttributeEditPage),
		typeof(BarEditorPage), typeof(DocumentedElementEditor), typeof(ElementInputForm), typeof(LifelineEditPage),
		typeof(MessageEditPage), typeof(MessagePropertiesPage), typeof(NoteInputForm), typeof(OperationEditPage),
		typeof(RelationshipEditPage), typeof(TimerEditPanel), typeof(ValueElementEditPage), typeof(SimpleElementEditPage),
		typeof(ElementEditorPage)};

	private ElementEditorBase m_page;
	private DiagramElementUI m_element;
	private EditContext m_diagram;
	private long m_itemType;

	/// <summary>
	/// The page that edits the element view (its element shown in it), or null when none does.
	/// </summary>
	public static ElementEditorBase CreatePage(DiagramView2 view, DiagramElementUI element)
	{
		foreach (Type type in s_pageTypes)
		{
			ElementEditorBase page = (ElementEditorBase)Activator.CreateInstance(type);
			if (page.CanEdit(element, element.ItemType))
			{
				PropertyInfo diagramView = type.GetProperty("DiagramView");
				if (diagramView != null && diagramView.PropertyType == typeof(DiagramView2))
					diagramView.SetValue(page, view, null);
				page.LoadElementUI(element, element.ItemType);
				return page;
			}
			page.Dispose();
		}
		return null;
	}

	public ElementEditForm(ElementEditorBase page, EditContext diagram, DiagramElementUI element)
		: this(page, diagram, element, element.ItemType)
	{
	}

	/// <summary>
	/// With no element, the page's values make a new element of the item type (the page creates and inserts it).
	/// </summary>
	public ElementEditForm(ElementEditorBase page, EditContext diagram, DiagramElementUI element, long itemType)
	{
		m_page = page;
		m_diagram = diagram;
		m_element = element;
		m_itemType = itemType;
		Text = (element == null || element.Element == null) ? string.Empty : element.Element.GetElementName();
		FormBorderStyle = FormBorderStyle.FixedDialog;
		StartPosition = FormStartPosition.CenterParent;
		MinimizeBox = false;
		MaximizeBox = false;
		ShowInTaskbar = false;
		page.Location = new Point(0, 0);
		Controls.Add(page);
		Button ok = new Button();
		ok.Text = "OK";
		ok.DialogResult = DialogResult.OK;
		ok.Location = new Point(Math.Max(page.Width, 260) - 253, page.Bottom + 8);
		Button cancel = new Button();
		cancel.Text = "Cancel";
		cancel.DialogResult = DialogResult.Cancel;
		cancel.Location = new Point(ok.Right + 8, ok.Top);
		Button apply = new Button();
		apply.Name = "IFCommit";
		apply.Text = "&Apply";
		apply.Location = new Point(cancel.Right + 8, ok.Top);
		apply.Click += new EventHandler(Apply_Click);
		Controls.Add(ok);
		Controls.Add(cancel);
		Controls.Add(apply);
		AcceptButton = ok;
		CancelButton = cancel;
		ClientSize = new Size(Math.Max(page.Width, 260), ok.Bottom + 8);
	}

	public ElementEditorBase Page
	{
		get {return m_page;}
	}

	/// <summary>
	/// Hands the page's values to the element (the page's own checks may refuse them and keep the dialog open).
	/// </summary>
	public bool ApplyChanges()
	{
		bool created;
		return m_page.HandleEnterRequest(m_diagram, m_element, DropTarget.None, m_itemType, out created);
	}

	/// <summary>
	/// Commits the page (Commands.IFCommit) and keeps the form open: a page that created an element is ready for the next.
	/// </summary>
	private void Apply_Click(object sender, EventArgs e)
	{
		ApplyChanges();
	}

	protected override void OnFormClosing(FormClosingEventArgs e)
	{
		if (DialogResult == DialogResult.OK && !ApplyChanges())
			e.Cancel = true;
		base.OnFormClosing(e);
	}
}
