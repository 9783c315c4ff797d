using System;
using System.Drawing;

/// <summary>
/// Base of the handles the pointer drags in a diagram view (a box's resize handles): it keeps
/// where the drag started and where it is now.
/// </summary>
public class DraggableItem : IDragDropHandler
{
	private Point m_start;
	private Point m_current;
	private bool m_dragging;

	public Point StartPoint
	{
		get {return m_start;}
	}

	public Point CurrentPoint
	{
		get {return m_current;}
	}

	public bool IsDragging
	{
		get {return m_dragging;}
	}

	public virtual bool StartDrag(Point location, bool modifierPressed)
	{
		m_start = location;
		m_current = location;
		m_dragging = true;
		return true;
	}

	public virtual void ContinueDrag(Point location, bool modifierPressed)
	{
		m_current = location;
		ProcessDragOffset(GetOffset(location), false);
	}

	public virtual void EndDrag(Point location, bool modifierPressed, bool cancelled)
	{
		m_current = location;
		m_dragging = false;
		if (!cancelled)
			CompleteDragOffset(GetOffset(location), modifierPressed);
	}

	/// <summary>
	/// The distance from where the drag started, in diagram units.
	/// </summary>
	private Point GetOffset(Point location)
	{
		Point start = ClientToLogical(m_start);
		Point current = ClientToLogical(location);
		return new Point(current.X - start.X, current.Y - start.Y);
	}

	/// <summary>
	/// A point of the control in diagram units.
	/// </summary>
	protected virtual Point ClientToLogical(Point point)
	{
		return point;
	}

	/// <summary>
	/// Follows the pointer (complete is false while the drag goes on).
	/// </summary>
	protected virtual void ProcessDragOffset(Point offset, bool complete)
	{
	}

	/// <summary>
	/// Applies the drag when the pointer is released.
	/// </summary>
	protected virtual void CompleteDragOffset(Point offset, bool modifierPressed)
	{
	}

	public virtual void NoDragPerformed()
	{
		m_dragging = false;
	}

	public virtual void ControlStateChanged(bool active)
	{
	}

	public virtual void Draw(Graphics graphics)
	{
	}

	public virtual void Dispose()
	{
	}
}
