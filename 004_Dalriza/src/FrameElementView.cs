using System;
using System.Drawing;
using Dalriza.SDB.Sequence;

/// <summary>
/// The view of a frame across the body: a rectangle the width of the body with its name at its top left corner.
/// </summary>
public class FrameElementView : TextElementView
{
	public FrameElementView()
	{
	}

	protected override Rectangle PlaceText(Rectangle parent, Rectangle text)
	{
		int margin = Diagram.PerformDUScaling(DU.Six, true);
		return new Rectangle(parent.Left + margin, 0, Math.Max(text.Width, parent.Width - 2 * margin), text.Height + 2 * margin);
	}

	/// <summary>
	/// The text stands at the top left corner of the frame.
	/// </summary>
	protected override Point TextLocation
	{
		get {return new Point(DiagramRectangle.Left + 2, DiagramRectangle.Top + 2);}
	}

	protected override void DrawBehindText(Graphics graphics)
	{
		using (Pen pen = new Pen(Color.Black))
			graphics.DrawRectangle(pen, DiagramRectangle);
	}
}
