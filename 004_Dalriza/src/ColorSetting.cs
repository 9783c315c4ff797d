using System;
using System.Drawing;

/// <summary>
/// A text colour of a style that may be left to the default, with the colour behind the text.
/// </summary>
[Serializable]
public class ColorSetting
{
	private Color m_color = Color.Empty;
	private ColorSetting m_back;

	public ColorSetting()
	{
	}

	public ColorSetting(Color color)
	{
		m_color = color;
	}

	public bool IsDefault
	{
		get {return m_color.IsEmpty;}
	}

	public Color Color
	{
		get {return m_color;}
		set {m_color = value;}
	}

	public Color ToColor()
	{
		return m_color.IsEmpty ? Color.Black : m_color;
	}

	public ColorSetting BackColor
	{
		get
		{
			if (m_back == null)
				m_back = new ColorSetting(Color.Empty);
			return m_back;
		}
	}
}
