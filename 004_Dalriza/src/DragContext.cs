using System;
using System.Drawing;
using System.Windows.Forms;

/// <summary>
/// A control in which the pointer drags items: a press starts a drag handler (GetDragHandler),
/// moves continue it, the release ends it; Escape cancels it.
/// </summary>
public class DragContext : UserControl
{
	private IDragDropHandler m_drag;
	private Point m_pressPoint;
	private bool m_pressed;
	private bool m_dragging;

	public DragContext()
	{
	}

	/// <summary>
	/// The drag in progress, or null.
	/// </summary>
	public IDragDropHandler ActiveDrag
	{
		get {return m_drag;}
	}

	/// <summary>
	/// The handler for a drag that starts at the point, or null for none.
	/// </summary>
	protected virtual IDragDropHandler GetDragHandler(Point point, bool copy)
	{
		return null;
	}

	protected override void OnMouseDown(MouseEventArgs e)
	{
		base.OnMouseDown(e);
		if (e.Button == MouseButtons.Left)
		{
			m_pressed = true;
			m_pressPoint = e.Location;
		}
	}

	protected override void OnMouseMove(MouseEventArgs e)
	{
		base.OnMouseMove(e);
		bool copy = (Control.ModifierKeys & Keys.Control) != 0;
		if (m_pressed && !m_dragging)
		{
			Size drag = SystemInformation.DragSize;
			if (Math.Abs(e.X - m_pressPoint.X) > drag.Width / 2 || Math.Abs(e.Y - m_pressPoint.Y) > drag.Height / 2)
			{
				m_drag = GetDragHandler(m_pressPoint, copy);
				m_dragging = m_drag != null && m_drag.StartDrag(m_pressPoint, copy);
				if (!m_dragging && m_drag != null)
				{
					m_drag.Dispose();
					m_drag = null;
				}
			}
		}
		if (m_dragging)
			m_drag.ContinueDrag(e.Location, copy);
	}

	protected override void OnMouseUp(MouseEventArgs e)
	{
		base.OnMouseUp(e);
		if (m_dragging)
			EndActiveDrag(e.Location, (Control.ModifierKeys & Keys.Control) != 0, false);
		m_pressed = false;
	}

	protected override bool ProcessDialogKey(Keys keyData)
	{
		if (keyData == Keys.Escape && m_dragging)
		{
			EndActiveDrag(PointToClient(Control.MousePosition), false, true);
			return true;
		}
		return base.ProcessDialogKey(keyData);
	}

	private void EndActiveDrag(Point point, bool copy, bool cancelled)
	{
		IDragDropHandler drag = m_drag;
		m_drag = null;
		m_dragging = false;
		m_pressed = false;
		drag.EndDrag(point, copy, cancelled);
		drag.Dispose();
		Invalidate();
	}
}
