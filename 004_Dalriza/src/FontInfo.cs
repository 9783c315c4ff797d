using System;
using System.Drawing;
using System.Windows.Forms;

/// <summary>
/// The font of a text: each part (name, size, bold, italic, underline, strikeout) is either set
/// or left to the default (an empty name, a size of 0, CheckState.Indeterminate).
/// </summary>
[Serializable]
public class FontInfo
{
	private string m_name = string.Empty;
	private float m_size;
	private CheckState m_bold = CheckState.Indeterminate;
	private CheckState m_italic = CheckState.Indeterminate;
	private CheckState m_underline = CheckState.Indeterminate;
	private CheckState m_strikeout = CheckState.Indeterminate;
	private Color m_color = Color.Empty;

	public string Name
	{
		get {return m_name;}
		set {m_name = value == null ? string.Empty : value;}
	}

	/// <summary>
	/// The size in points.
	/// </summary>
	public float Size
	{
		get {return m_size;}
		set {m_size = value;}
	}

	public CheckState Bold
	{
		get {return m_bold;}
		set {m_bold = value;}
	}

	public CheckState Italic
	{
		get {return m_italic;}
		set {m_italic = value;}
	}

	public CheckState Underline
	{
		get {return m_underline;}
		set {m_underline = value;}
	}

	public CheckState Strikeout
	{
		get {return m_strikeout;}
		set {m_strikeout = value;}
	}

	public Color Color
	{
		get {return m_color;}
		set {m_color = value;}
	}

	public bool IsNameDefault {get {return m_name.Length == 0;}}
	public bool IsSizeDefault {get {return m_size <= 0;}}
	public bool IsBoldDefault {get {return m_bold == CheckState.Indeterminate;}}
	public bool IsItalicDefault {get {return m_italic == CheckState.Indeterminate;}}
	public bool IsUnderlineDefault {get {return m_underline == CheckState.Indeterminate;}}
	public bool IsStrikeoutDefault {get {return m_strikeout == CheckState.Indeterminate;}}

	public bool IsDefault
	{
		get {return IsNameDefault && IsSizeDefault && IsBoldDefault && IsItalicDefault && IsUnderlineDefault && IsStrikeoutDefault && m_color.IsEmpty;}
	}

	public FontStyle Style
	{
		get
		{
			FontStyle style = FontStyle.Regular;
			if (m_bold == CheckState.Checked) style |= FontStyle.Bold;
			if (m_italic == CheckState.Checked) style |= FontStyle.Italic;
			if (m_underline == CheckState.Checked) style |= FontStyle.Underline;
			if (m_strikeout == CheckState.Checked) style |= FontStyle.Strikeout;
			return style;
		}
	}

	/// <summary>
	/// A font of these settings, taking what is left to the default from the default font.
	/// </summary>
	public Font CreateFont(Font defaultFont)
	{
		string name = IsNameDefault ? (defaultFont == null ? StringDecoder.DecodeString("\u001B(3;6") : defaultFont.FontFamily.Name) : m_name;
		float size = IsSizeDefault ? (defaultFont == null ? 8.25f : defaultFont.SizeInPoints) : m_size;
		FontStyle style = Style;
		if (defaultFont != null)
		{
			if (IsBoldDefault && defaultFont.Bold) style |= FontStyle.Bold;
			if (IsItalicDefault && defaultFont.Italic) style |= FontStyle.Italic;
		}
		try
		{
			return new Font(name, size, style, GraphicsUnit.Point);
		}
		catch (ArgumentException)
		{
			return new Font(FontFamily.GenericSansSerif, size, style, GraphicsUnit.Point);
		}
	}

	/// <summary>
	/// Takes over another font's settings.
	/// </summary>
	public void SetSettings(FontInfo other)
	{
		if (other == null)
			return;
		m_name = other.m_name;
		m_size = other.m_size;
		m_bold = other.m_bold;
		m_italic = other.m_italic;
		m_underline = other.m_underline;
		m_strikeout = other.m_strikeout;
		m_color = other.m_color;
	}

	public FontInfo Clone()
	{
		return (FontInfo)MemberwiseClone();
	}
}
