/*
 * An empty diagram element: it draws nothing, asks for zero minimum size, positions nothing and
 * passes updates to the base class.
 */
using System.Drawing;
using System.Drawing.Drawing2D;
using Dalriza.SDB;

public class BlankDiagramElement : DiagramElementUI
{
	public BlankDiagramElement()
	{
	}

	public override void Draw(Graphics g,
		Rectangle boundsRect)
	{
	}

	public override void Update(ModelUpdateEventType updateEventType)
	{
		base.Update (updateEventType);
	}

	public override Size MinimumRequiredSize()
	{
		return new Size(0, 0);
	}

	public override void PositionElements()
	{
	}
}
