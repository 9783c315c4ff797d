using System;
using System.Drawing;
using Dalriza.SDB;

/// <summary>
/// A colour of a diagram's style with its transparency setting (Alpha): Default leaves it to
/// the style above, Transparent paints nothing, UseAlphaLevel applies AlphaLevel.
/// </summary>
[Serializable]
public class DiagramColor
{
	private Color m_color = Color.Empty;
	private Alpha m_alpha = Alpha.Default;
	private int m_alphaLevel = 255;

	public DiagramColor()
	{
	}

	public DiagramColor(Color color)
	{
		m_color = color;
	}

	public void Set(Color color)
	{
		m_color = color;
	}

	public Color Color
	{
		get {return m_color;}
		set {m_color = value;}
	}

	public Alpha Alpha
	{
		get {return m_alpha;}
		set {m_alpha = value;}
	}

	public int AlphaLevel
	{
		get {return m_alphaLevel;}
		set {m_alphaLevel = Math.Max(0, Math.Min(255, value));}
	}

	public bool IsEmpty
	{
		get {return m_color.IsEmpty;}
	}

	public bool IsTransparent
	{
		get {return m_alpha == Alpha.Transparent || m_color.IsEmpty;}
	}

	/// <summary>
	/// The colour to paint with.
	/// </summary>
	public Color GetColor()
	{
		if (m_alpha == Alpha.Transparent)
			return Color.Transparent;
		if (m_alpha == Alpha.UseAlphaLevel)
			return Color.FromArgb(m_alphaLevel, m_color);
		return m_color;
	}

	public DiagramColor Clone()
	{
		DiagramColor copy = new DiagramColor(m_color);
		copy.m_alpha = m_alpha;
		copy.m_alphaLevel = m_alphaLevel;
		return copy;
	}
}
