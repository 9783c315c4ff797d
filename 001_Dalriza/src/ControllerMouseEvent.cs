using System.Drawing;
using System.Windows.Forms;
using Dalriza.Controller;

/// <summary>
/// A mouse event as the controllers pass it on: the button, what happened, where, and whether a controller handled it
/// (and took the mouse).
/// </summary>
public struct ControllerMouseEvent
{
	private MouseButtons button;
	private MouseAction action;
	private Point location;
	private bool handled;
	private bool captured;

	public ControllerMouseEvent(MouseButtons button, MouseAction action, Point location)
	{
		this.button = button;
		this.action = action;
		this.location = location;
		this.handled = false;
		this.captured = false;
	}

	public MouseButtons Button
	{
		get { return button; }
	}

	public MouseAction Action
	{
		get { return action; }
	}

	/// <summary>Where the mouse is, in the host control's coordinates.</summary>
	public Point Location
	{
		get { return location; }
		set { location = value; }
	}

	/// <summary>Whether a controller handled the event (the others then leave it).</summary>
	public bool Handled
	{
		get { return handled; }
		set { handled = value; }
	}

	/// <summary>Whether the handling controller holds the mouse.</summary>
	public bool Captured
	{
		get { return captured; }
		set { captured = value; }
	}
}
