using System.Windows.Forms;

/// <summary>
/// The window (an MDI child tab of the main window) that shows a container node: the nodes it
/// holds.
/// </summary>
public class ElementFormView : Form
{
	private ContainerElement m_node;
	private ListBox m_list;

	public ElementFormView(ContainerElement node)
	{
		m_node = node;
		Text = node == null ? string.Empty : node.Name;
		m_list = new ListBox();
		m_list.Dock = DockStyle.Fill;
		Controls.Add(m_list);
		if (node != null)
		{
			foreach (ModelNode child in node.ChildNodes)
				m_list.Items.Add(child);
		}
	}

	public ContainerElement Node
	{
		get {return m_node;}
	}
}
