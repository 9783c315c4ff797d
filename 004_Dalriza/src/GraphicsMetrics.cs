using System;
using System.Drawing;

/// <summary>
/// Measures of a printer's graphics.
/// </summary>
public static class GraphicsMetrics
{
	/// <summary>
	/// The offset of the printable area from the page's corner, in hundredths of an inch (the
	/// part of the page the printer cannot print on). Graphics that are not a printer's have none.
	/// </summary>
	public static Size MeasurePrintableArea(Graphics graphics)
	{
		try
		{
			RectangleF clip = graphics.VisibleClipBounds;
			return new Size(Math.Max(0, (int)-clip.X), Math.Max(0, (int)-clip.Y));
		}
		catch (Exception)
		{
			return Size.Empty;
		}
	}
}
