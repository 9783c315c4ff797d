using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using Dalriza.SDB;

/// <summary>
/// How a line or a border is drawn: colour, width (in points), dash style; and the colour of
/// what it encloses.
/// </summary>
[Serializable]
public class LineStyle
{
	private DiagramColor m_color = new DiagramColor(System.Drawing.Color.Black);
	private DiagramColor m_backColor = new DiagramColor(System.Drawing.Color.White);
	private float m_width = 1f;
	private DefaultableDashStyle m_dash = DefaultableDashStyle.Default;
	private bool m_isNull;

	public LineStyle()
	{
	}

	public LineStyle(Color color, float width)
	{
		m_color = new DiagramColor(color);
		m_width = width;
	}

	public DiagramColor Color
	{
		get {return m_color;}
		set {m_color = value;}
	}

	public DiagramColor BorderColor
	{
		get {return m_color;}
		set {m_color = value;}
	}

	public DiagramColor BackColor
	{
		get {return m_backColor;}
		set {m_backColor = value;}
	}

	/// <summary>
	/// The line width in device units.
	/// </summary>
	public float Width
	{
		get {return m_width;}
		set {m_width = value;}
	}

	public Colour BorderWidth
	{
		get {return Colour.Create(m_width / 100.0, Colour.INCH);}
	}

	public DefaultableDashStyle DashStyle
	{
		get {return m_dash;}
		set {m_dash = value;}
	}

	/// <summary>
	/// True when no line is drawn.
	/// </summary>
	public bool IsNull
	{
		get {return m_isNull;}
		set {m_isNull = value;}
	}

	public bool Transparent
	{
		get {return m_isNull || m_color.IsTransparent;}
	}

	public LineStyle Value
	{
		get {return this;}
	}

	public Pen CreatePen()
	{
		return CreatePen(m_color.GetColor());
	}

	public Pen CreateBorderPen()
	{
		return CreatePen();
	}

	public Pen CreatePen(Color color)
	{
		Pen pen = new Pen(m_isNull ? System.Drawing.Color.Transparent : color, Math.Max(1f, m_width));
		switch (m_dash)
		{
			case DefaultableDashStyle.Dash: pen.DashStyle = System.Drawing.Drawing2D.DashStyle.Dash; break;
			case DefaultableDashStyle.Dot: pen.DashStyle = System.Drawing.Drawing2D.DashStyle.Dot; break;
			case DefaultableDashStyle.DashDot: pen.DashStyle = System.Drawing.Drawing2D.DashStyle.DashDot; break;
			case DefaultableDashStyle.DashDotDot: pen.DashStyle = System.Drawing.Drawing2D.DashStyle.DashDotDot; break;
		}
		return pen;
	}

	public LineStyle Clone()
	{
		LineStyle copy = (LineStyle)MemberwiseClone();
		copy.m_color = m_color.Clone();
		copy.m_backColor = m_backColor.Clone();
		return copy;
	}
}
