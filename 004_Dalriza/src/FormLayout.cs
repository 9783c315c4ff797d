using System;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;

/// <summary>
/// The saved layout of a window: its bounds and state, and named pieces of layout data that the
/// window adds (its dock layout, the expansion of its trees).
/// </summary>
[Serializable]
public class FormLayout
{
	private int m_id;
	private Rectangle m_bounds;
	private FormWindowState m_windowState;
	private Hashtable m_properties = new Hashtable();

	public FormLayout()
	{
	}

	public FormLayout(int id, Form form, bool keepWindowState, Point location, Size size)
	{
		m_id = id;
		m_bounds = new Rectangle(location, size);
		m_windowState = keepWindowState ? form.WindowState : FormWindowState.Normal;
	}

	public FormLayout(Form form)
	{
		m_bounds = (form.WindowState == FormWindowState.Normal) ? form.Bounds : form.RestoreBounds;
		m_windowState = (form.WindowState == FormWindowState.Minimized) ? FormWindowState.Normal : form.WindowState;
	}

	public int Id
	{
		get
		{
			return m_id;
		}
	}

	public Rectangle Bounds
	{
		get
		{
			return m_bounds;
		}
	}

	public FormWindowState WindowState
	{
		get
		{
			return m_windowState;
		}
		set
		{
			m_windowState = value;
		}
	}

	/// <summary>
	/// Puts the form back where the layout was taken; a layout without bounds leaves it alone.
	/// </summary>
	public void RestoreLayout(Form form)
	{
		if (m_bounds.IsEmpty)
		{
			return;
		}

		form.StartPosition = FormStartPosition.Manual;
		form.Bounds = m_bounds;
		form.WindowState = m_windowState;
	}

	public void SetProperty(string name, object value)
	{
		m_properties[name] = value;
	}

	public bool HasProperty(string name)
	{
		return m_properties.ContainsKey(name);
	}

	public object GetProperty(string name)
	{
		return m_properties[name];
	}

	public string GetString(string name)
	{
		return (string)m_properties[name];
	}

	/// <summary>
	/// Removes a piece of layout data; removing one that is not there is an error when mustExist.
	/// </summary>
	public void RemoveProperty(string name, bool mustExist)
	{
		if (mustExist && !m_properties.ContainsKey(name))
		{
			throw new ArgumentException(name);
		}

		m_properties.Remove(name);
	}
}
