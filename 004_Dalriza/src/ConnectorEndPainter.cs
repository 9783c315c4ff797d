using System;
using System.Drawing;
using System.Drawing.Drawing2D;

/// <summary>
/// Draws a connector from a symbol to a lifeline, with a small filled arrow head at its end.
/// </summary>
public static class ConnectorEndPainter
{
	public static void Draw(Graphics graphics, LineStyle line, DiagramColor fill, LineStyle end, Point from, Point to, IDiagramView view)
	{
		using (Pen pen = line.CreatePen())
		{
			DrawingHelpers.LineDrawer.DrawLine(graphics, pen, from, to);
		}
		int size = view == null ? 6 : Math.Max(3, view.PerformDUScaling(DU.Four, false));
		double angle = Math.Atan2(to.Y - from.Y, to.X - from.X);
		Point[] head = new Point[]
		{
			to,
			new Point((int)(to.X - size * Math.Cos(angle - Math.PI / 6)), (int)(to.Y - size * Math.Sin(angle - Math.PI / 6))),
			new Point((int)(to.X - size * Math.Cos(angle + Math.PI / 6)), (int)(to.Y - size * Math.Sin(angle + Math.PI / 6)))
		};
		Color color = end == null ? Color.Black : end.Color.GetColor();
		using (SolidBrush brush = new SolidBrush(color))
		{
			graphics.FillPolygon(brush, head);
		}
	}
}
