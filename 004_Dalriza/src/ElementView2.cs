using System;
using System.Collections;
using System.Drawing;
using System.Text;
using System.Windows.Forms;

/// <summary>
/// The window (an MDI child tab of the main window) that shows a diagram node: its diagram in a
/// DiagramView2.
/// </summary>
public class ElementView2 : Form, IViewContainerHost
{
	private ActionItem m_node;
	private DiagramView2 m_view;

	/// <summary>
	/// Prepares what every diagram window shares (the drawing resources).
	/// </summary>
	public static void Initialize()
	{
		DrawingHelpers.Initialize();
	}

	public ElementView2() : this(null)
	{
	}

	public ElementView2(ActionItem node)
	{
		m_view = new DiagramView2();
		m_view.Dock = DockStyle.Fill;
		m_view.AutoScroll = true;
		Controls.Add(m_view);
		SetNode(node);
	}

	public void SetNode(ActionItem node)
	{
		m_node = node;
		Text = node == null ? string.Empty : node.Name;
		m_view.Diagram = node == null ? null : node.Diagram;
	}

	/// <summary>
	/// The diagram node the window shows.
	/// </summary>
	public ActionItem MainDiagram
	{
		get {return m_node;}
	}

	public DiagramView2 DiagramView
	{
		get {return m_view;}
	}

	private ArrayList m_nonModifyControls = new ArrayList();

	/// <summary>
	/// A control of the window whose changes do not change the diagram (a selector).
	/// </summary>
	public void RegisterNonModifyControl(Control control)
	{
		if (control != null && !m_nonModifyControls.Contains(control))
			m_nonModifyControls.Add(control);
	}

	public bool IsNonModifyControl(Control control)
	{
		return m_nonModifyControls.Contains(control);
	}

	/// <summary>
	/// Holds back the diagram view's updates while settings are loaded into the diagram.
	/// </summary>
	public void BeginLoadData()
	{
		if (m_node != null)
			m_node.Diagram.SuspendUpdates();
	}

	/// <summary>
	/// Lets the diagram view follow the diagram again, and updates it.
	/// </summary>
	public void EndLoadData()
	{
		if (m_node != null)
		{
			m_node.Diagram.ResumeUpdates();
			m_view.UpdateDiagram(Dalriza.SDB.ModelUpdateEventType.ContentChange);
		}
	}

	/// <summary>
	/// Follows the links the diagram's elements show (clicks and pointer passing).
	/// </summary>
	public void RegisterDiagramLinkActionClientHandler(ElementEventHandler handler)
	{
		m_view.LinkStatus += handler;
	}

	/// <summary>
	/// The items of a list, one a line.
	/// </summary>
	public static string GetTextFromArrayList(ArrayList items)
	{
		StringBuilder text = new StringBuilder();
		if (items != null)
		{
			foreach (object item in items)
			{
				if (text.Length > 0)
					text.Append(Environment.NewLine);
				text.Append(item);
			}
		}
		return text.ToString();
	}

	/// <summary>
	/// The text kept in a map under a key, or an empty text.
	/// </summary>
	public static string GetTextFromStringMapCollection(IDictionary map, object key)
	{
		if (map == null || key == null)
			return string.Empty;
		string text = map[key] as string;
		return text == null ? string.Empty : text;
	}

	/// <summary>
	/// The lines of a text, without empty ones.
	/// </summary>
	public static ArrayList GetArrayListFromText(string text)
	{
		ArrayList items = new ArrayList();
		if (text != null)
		{
			foreach (string line in text.Split(new char[] {'\r', '\n'}))
			{
				string item = line.Trim();
				if (item.Length > 0 && !items.Contains(item))
					items.Add(item);
			}
		}
		return items;
	}
}
