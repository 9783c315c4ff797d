using System;
using System.Drawing;
using Dalriza.SDB.Sequence;

/// <summary>
/// The view of a block's end: a short bar across its lifeline, where the brace of the block it closes ends.
/// </summary>
public class BlockEndView : TextElementView
{
	public BlockEndView()
	{
	}

	protected override Rectangle PlaceText(Rectangle parent, Rectangle text)
	{
		ElementBase end = Element as ElementBase;
		Lifeline2 lifeline = (end == null || BodyUI == null) ? null : BodyUI.FindLifeline(end.Source);
		int half = Diagram.PerformDUScaling(DU.Six, false);
		int x = lifeline == null ? parent.Left : lifeline.Location.X - half;
		return new Rectangle(x, 0, Math.Max(text.Width, 2 * half), Math.Max(text.Height, half));
	}

	protected override void DrawBehindText(Graphics graphics)
	{
		Rectangle bar = DiagramRectangle;
		using (Pen pen = new Pen(Color.Black))
			graphics.DrawLine(pen, bar.Left, bar.Top, bar.Right, bar.Top);
	}
}
