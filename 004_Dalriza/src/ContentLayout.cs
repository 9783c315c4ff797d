using System;
using System.Drawing;
using Dalriza.SDB;

/// <summary>
/// The format of a block of text in a diagram: its font and colour, its alignment and wrapping,
/// the box around it (style, border, fill, margin) and the box's minimum and preferred size.
/// </summary>
[Serializable]
public class ContentLayout
{
	/// <summary>
	/// Where the text stands in its box.
	/// </summary>
	[Serializable]
	public class TextPlacement
	{
		private HAlign m_horizontal = HAlign.Default;
		private VAlign m_vertical = VAlign.Default;

		public HAlign HorizontalStyle
		{
			get {return m_horizontal;}
			set {m_horizontal = value;}
		}

		public VAlign VerticalStyle
		{
			get {return m_vertical;}
			set {m_vertical = value;}
		}
	}

	/// <summary>
	/// The font and colour of the text.
	/// </summary>
	[Serializable]
	public class TextAppearance
	{
		private FontInfo m_font = new FontInfo();
		private ColorSetting m_foreColor = new ColorSetting();

		public FontInfo FontData
		{
			get {return m_font;}
			set {m_font = value;}
		}

		public ColorSetting ForeColor
		{
			get {return m_foreColor;}
			set {m_foreColor = value;}
		}

		public bool IsForeColorDefault
		{
			get {return m_foreColor.IsDefault;}
		}

		public bool IsDefault
		{
			get {return m_font.IsDefault && m_foreColor.IsDefault;}
		}
	}

	private TextAppearance m_appearance = new TextAppearance();
	private TextPlacement m_placement = new TextPlacement();
	private HAlign m_alignment = HAlign.Default;
	private bool m_wrap = true;
	private TextBoxStyle m_boxStyle = TextBoxStyle.None;
	private LineStyle m_border = new LineStyle();
	private DiagramColor m_fill = new DiagramColor();
	private Colour m_internalMargin = Colour.Create(2.0 / 72, Colour.INCH);
	private Colour m_minWidth = new Colour(-1, Colour.INCH);
	private Colour m_minHeight = new Colour(-1, Colour.INCH);
	private Colour m_preferredWidth = new Colour(-1, Colour.INCH);
	private Colour m_preferredHeight = new Colour(-1, Colour.INCH);
	private bool m_nodeSizeDP;
	private bool m_defaultCornerRatio = true;
	private SizeF m_cornerRatio = new SizeF(2.5f, 2.5f);

	public ContentLayout()
	{
		m_border.IsNull = true;
	}

	#region Text
	public TextAppearance Appearance
	{
		get {return m_appearance;}
	}

	/// <summary>
	/// The font of the text.
	/// </summary>
	public FontInfo TextFormat
	{
		get {return m_appearance.FontData;}
	}

	public Color TextColor
	{
		get {return m_appearance.ForeColor.ToColor();}
		set {m_appearance.ForeColor.Color = value;}
	}

	/// <summary>
	/// Whether the text wraps at the box's preferred width.
	/// </summary>
	public bool Wrap
	{
		get {return m_wrap;}
		set {m_wrap = value;}
	}

	public bool SizeProperty
	{
		get {return m_wrap;}
	}

	/// <summary>
	/// How the lines of the text align with each other.
	/// </summary>
	public HAlign Alignment
	{
		get {return m_alignment;}
		set {m_alignment = value;}
	}

	public HAlign HorizontalAlignment
	{
		get {return m_placement.HorizontalStyle;}
		set {m_placement.HorizontalStyle = value; m_alignment = value;}
	}

	public void ResetHorizontalAlignment()
	{
		m_placement.HorizontalStyle = HAlign.Default;
		m_alignment = HAlign.Default;
	}

	public HAlign HAlignment
	{
		get {return m_placement.HorizontalStyle;}
		set {HorizontalAlignment = value;}
	}

	public HAlign halign
	{
		get {return m_placement.HorizontalStyle;}
	}

	public VAlign VAlignment
	{
		get {return m_placement.VerticalStyle;}
		set {m_placement.VerticalStyle = value;}
	}

	/// <summary>
	/// Where the text stands in its box.
	/// </summary>
	public TextPlacement Shadow
	{
		get {return m_placement;}
	}
	#endregion

	#region Box
	public TextBoxStyle BoxStyle
	{
		get {return m_boxStyle;}
		set {m_boxStyle = value;}
	}

	public LineStyle Border
	{
		get {return m_border;}
		set {m_border = value;}
	}

	public DiagramColor Fill
	{
		get {return m_fill;}
		set {m_fill = value;}
	}

	public Colour InternalMargin
	{
		get {return m_internalMargin;}
		set {m_internalMargin = value;}
	}

	/// <summary>
	/// True when the box sizes are the text's own (no margin is added).
	/// </summary>
	public bool NodeSizeDP
	{
		get {return m_nodeSizeDP;}
		set {m_nodeSizeDP = value;}
	}

	public Colour MinNodeWidth
	{
		get {return m_minWidth;}
		set {m_minWidth = value;}
	}

	public Colour MinNodeHeight
	{
		get {return m_minHeight;}
		set {m_minHeight = value;}
	}

	public Colour PreferredNodeWidth
	{
		get {return m_preferredWidth;}
		set {m_preferredWidth = value;}
	}

	public Colour PreferredNodeHeight
	{
		get {return m_preferredHeight;}
		set {m_preferredHeight = value;}
	}

	public bool IgnoreMinWidth
	{
		get {return m_minWidth.Value < 0;}
	}

	public bool IgnoreMinHeight
	{
		get {return m_minHeight.Value < 0;}
	}

	public bool IgnorePreferredWidth
	{
		get {return m_preferredWidth.Value < 0;}
	}

	public bool DefaultCornerRatio
	{
		get {return m_defaultCornerRatio;}
		set {m_defaultCornerRatio = value;}
	}

	public SizeF CornerRatio
	{
		get {return m_cornerRatio;}
		set {m_cornerRatio = value; m_defaultCornerRatio = false;}
	}
	#endregion

	#region Width of a title or description
	private bool m_fullWidth = true;
	private Colour m_maxWidth = Colour.Create(6.5, Colour.INCH);

	/// <summary>
	/// Whether the text takes the whole width of the diagram (else at most MaxWidth).
	/// </summary>
	public bool AutoWidth
	{
		get {return m_fullWidth;}
		set {m_fullWidth = value;}
	}

	public bool FullScale
	{
		get {return m_fullWidth;}
	}

	public Colour MaxWidth
	{
		get {return m_maxWidth;}
		set {m_maxWidth = value;}
	}

	public Colour DiagramWidth
	{
		get {return m_maxWidth;}
	}

	/// <summary>
	/// How the text's box stands in the width it has.
	/// </summary>
	public HAlign Justify
	{
		get {return m_placement.HorizontalStyle;}
	}
	#endregion

	#region Sizing by the user
	private bool m_relativeLeft;
	private bool m_relativeRight;
	private bool m_relativeTop;
	private bool m_relativeBottom;

	/// <summary>
	/// Whether the box keeps the size the user gave it, edge by edge.
	/// </summary>
	public bool IsRelativeLeft {get {return m_relativeLeft;}}
	public bool IsRelativeRight {get {return m_relativeRight;}}
	public bool IsRelativeTop {get {return m_relativeTop;}}
	public bool IsRelativeBottom {get {return m_relativeBottom;}}

	public void SetRelativeLeft() {m_relativeLeft = true;}
	public void SetRelativeRight() {m_relativeRight = true;}
	public void SetRelativeTop() {m_relativeTop = true;}
	public void SetRelativeBottom() {m_relativeBottom = true;}

	/// <summary>
	/// Sets the width the user gave the box (its preferred and least width).
	/// </summary>
	public void SetWidth(Colour width)
	{
		m_preferredWidth = width;
	}

	public void SetRelativeWidth(Colour width)
	{
		m_minWidth = width;
	}

	public void SetHeight(Colour height)
	{
		m_preferredHeight = height;
	}

	public void SetRelativeHeight(Colour height)
	{
		m_minHeight = height;
	}
	#endregion

	public ContentLayout Clone()
	{
		ContentLayout copy = (ContentLayout)MemberwiseClone();
		copy.m_appearance = new TextAppearance();
		copy.m_appearance.FontData = m_appearance.FontData.Clone();
		copy.m_appearance.ForeColor = new ColorSetting(m_appearance.ForeColor.Color);
		copy.m_placement = new TextPlacement();
		copy.m_placement.HorizontalStyle = m_placement.HorizontalStyle;
		copy.m_placement.VerticalStyle = m_placement.VerticalStyle;
		copy.m_border = m_border.Clone();
		copy.m_fill = m_fill.Clone();
		return copy;
	}
}
