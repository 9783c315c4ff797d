using System.Drawing;

/// <summary>
/// Fills the background of a box with a diagram colour.
/// </summary>
public class BackgroundPainter
{
	private DiagramColor m_fill = new DiagramColor();

	/// <summary>
	/// The colour this painter fills with.
	/// </summary>
	public DiagramColor Fill
	{
		get {return m_fill;}
	}

	/// <summary>
	/// Fills the area with the colour; a transparent or empty colour leaves it as it is. The
	/// diagram's background (may be null) stands behind a partly transparent colour.
	/// </summary>
	public static void Paint(Graphics graphics, DiagramColor fill, Rectangle area, DiagramColor background)
	{
		if (fill == null || fill.IsTransparent || area.Width <= 0 || area.Height <= 0)
			return;
		Color color = fill.GetColor();
		if (color.A < 255 && background != null && !background.IsTransparent)
		{
			using (SolidBrush back = new SolidBrush(background.GetColor()))
				graphics.FillRectangle(back, area);
		}
		using (SolidBrush brush = new SolidBrush(color))
			graphics.FillRectangle(brush, area);
	}

	public static void Paint(Graphics graphics, BackgroundPainter painter, Rectangle area, DiagramColor background)
	{
		Paint(graphics, painter == null ? null : painter.m_fill, area, background);
	}
}
