using System;
using System.Drawing;
using Dalriza.SDB;

/// <summary>
/// A block of text: it measures the text for a font and a width (wrapping it at the width when
/// asked), and paints it in its box.
/// </summary>
public class ElementView : LayoutElement
{
	private string m_text = string.Empty;
	private string m_lines = string.Empty;
	private HAlign m_alignment = HAlign.Default;
	private bool m_wrap = true;

	public ElementView()
	{
	}

	public string Text
	{
		get {return m_text;}
		set
		{
			string text = value == null ? string.Empty : value;
			if (text != m_text)
				m_text = m_lines = text;
		}
	}

	/// <summary>
	/// Measures the text and returns the box it takes at the origin: at least the least size,
	/// at most the preferred width when the text wraps (a negative value sets no limit).
	/// </summary>
	public Rectangle Position(FontInfo font, int minWidth, int minHeight, int preferredWidth, int preferredHeight, bool wrap, HAlign alignment)
	{
		m_alignment = alignment;
		m_wrap = wrap;
		Size size = Size.Empty;
		IDiagramView view = Diagram;
		Graphics graphics = view == null ? null : view.GetGraphics();
		bool own = graphics == null;
		if (own)
			graphics = Graphics.FromImage(new Bitmap(1, 1));
		try
		{
			using (Font f = CreateFont(font))
			{
				string text = m_text.Length == 0 ? " " : m_text;
				SizeF measured = wrap && preferredWidth > 0
					? graphics.MeasureString(text, f, preferredWidth, CreateFormat())
					: graphics.MeasureString(text, f, new PointF(0, 0), CreateFormat());
				size = new Size((int)Math.Ceiling(measured.Width), (int)Math.Ceiling(measured.Height));
				m_lines = wrap && preferredWidth > 0 ? BreakLines(graphics, f, preferredWidth) : m_text;
			}
		}
		finally
		{
			if (own)
				graphics.Dispose();
			else
				view.ReleaseGraphics(graphics);
		}
		size.Width = Math.Max(size.Width, minWidth);
		size.Height = Math.Max(size.Height, Math.Max(minHeight, preferredHeight));
		return new Rectangle(Point.Empty, size);
	}

	/// <summary>
	/// Paints the text in the view's box.
	/// </summary>
	public void Render(Graphics graphics, FontInfo font)
	{
		if (m_text.Length == 0 || diagramRectangle.Width <= 0 || diagramRectangle.Height <= 0)
			return;
		using (Font f = CreateFont(font))
		using (SolidBrush brush = new SolidBrush(font == null || font.Color.IsEmpty ? Color.Black : font.Color))
		using (StringFormat format = CreateFormat())
		{
			format.FormatFlags |= StringFormatFlags.NoWrap;
			graphics.DrawString(m_lines, f, brush, new RectangleF(diagramRectangle.X, diagramRectangle.Y, diagramRectangle.Width + 1, diagramRectangle.Height + 1), format);
		}
	}

	/// <summary>
	/// The text with a line break wherever the measure wrapped it at the width: a scaled font, whose
	/// glyphs may draw wider, then keeps the measured lines instead of wrapping them again.
	/// </summary>
	private string BreakLines(Graphics graphics, Font font, int width)
	{
		string lines = string.Empty;
		string rest = m_text;
		using (StringFormat format = CreateFormat())
		{
			SizeF oneLine = new SizeF(width, graphics.MeasureString(" ", font, new PointF(0, 0), format).Height);
			while (rest.Length > 0)
			{
				int fitted, filled;
				graphics.MeasureString(rest, font, oneLine, format, out fitted, out filled);
				string line = rest.Substring(0, Math.Max(1, fitted));
				rest = rest.Substring(line.Length);
				if (!line.EndsWith("\n") && rest.Length > 0)
				{
					line = line.TrimEnd(' ') + "\n";
					rest = rest.TrimStart(' ');
				}
				lines += line;
			}
		}
		return lines;
	}

	/// <summary>
	/// Paints the text in the format's font and colour.
	/// </summary>
	public void Paint(Graphics graphics, ContentLayout format)
	{
		if (format == null)
		{
			Render(graphics, null);
			return;
		}
		FontInfo font = format.TextFormat.Clone();
		if (font.Color.IsEmpty && !format.Appearance.IsForeColorDefault)
			font.Color = format.TextColor;
		Render(graphics, font);
	}

	public override void Draw(Graphics graphics, Rectangle clippingRect)
	{
		Render(graphics, null);
	}

	private Font CreateFont(FontInfo font)
	{
		Font defaultFont = Diagram == null ? null : Diagram.DefaultDiagramFont;
		if (font == null)
			return defaultFont == null ? new Font(FontFamily.GenericSansSerif, 8.25f) : (Font)defaultFont.Clone();
		return font.CreateFont(defaultFont);
	}

	private StringFormat CreateFormat()
	{
		StringFormat format = new StringFormat(StringFormat.GenericTypographic);
		format.FormatFlags |= StringFormatFlags.MeasureTrailingSpaces;
		if (!m_wrap)
			format.FormatFlags |= StringFormatFlags.NoWrap;
		switch (m_alignment)
		{
			case HAlign.Near: format.Alignment = StringAlignment.Near; break;
			case HAlign.Far: format.Alignment = StringAlignment.Far; break;
			case HAlign.Center: format.Alignment = StringAlignment.Center; break;
			default: format.Alignment = StringAlignment.Near; break;
		}
		return format;
	}
}
