using System;
using System.Drawing;
using Dalriza.SDB;
using Dalriza.SDB.Sequence;

/// <summary>
/// The appearance of a diagram element: the format of its text, its lines and fill, its
/// padding; the values it leaves unset come from the diagram's styles.
/// </summary>
[Serializable]
public class AppearanceValues : AppearanceSettings
{
	private ContentLayout m_text = new ContentLayout();
	private LineStyle m_line = new LineStyle();
	private LineStyle m_border = new LineStyle();
	private DiagramColor m_fill = new DiagramColor(Color.White);
	private DiagramColor m_accent = new DiagramColor(Color.Black);
	private Colour m_xPadding = ElementData.ElementAppearance.Undefined;
	private Colour m_yPadding = ElementData.ElementAppearance.Undefined;
	private bool m_lifelined = true;
	private ZLayer m_separatorLayer = ZLayer.Default;
	private string m_documentation = string.Empty;

	public AppearanceValues()
	{
		m_border.IsNull = true;
	}

	#region Text
	/// <summary>
	/// The format of the element's text.
	/// </summary>
	public ContentLayout TextAppearance
	{
		get {return m_text;}
		set {m_text = value;}
	}

	public ContentLayout TextStyle {get {return m_text;}}
	public ContentLayout TextFormat {get {return m_text;}}
	public ContentLayout TextLayout {get {return m_text;}}
	public ContentLayout Format {get {return m_text;}}
	public ContentLayout StateColors {get {return m_text;}}
	public AppearanceValues LabelStyle {get {return this;}}

	public ContentLayout getDefaultTextAppearance()
	{
		return m_text;
	}
	#endregion

	#region Lines and fill
	/// <summary>
	/// The element's lines (a message's arrow, a lifeline).
	/// </summary>
	public LineStyle LineAppearance
	{
		get {return m_line;}
		set {m_line = value;}
	}

	public LineStyle LineStyle {get {return m_line;}}
	public LineStyle TimerSymbolLineAppearance {get {return m_line;}}
	public LineStyle TimerEndAppearance {get {return m_line;}}

	public LineStyle GetLineAppearance()
	{
		return m_line;
	}

	/// <summary>
	/// The border of the element's box.
	/// </summary>
	public LineStyle Border
	{
		get {return m_border;}
		set {m_border = value;}
	}

	public LineStyle BorderGeometry {get {return m_border;}}
	public LineStyle BodyGeometry {get {return m_line;}}

	/// <summary>
	/// The fill of the element's box.
	/// </summary>
	public DiagramColor FillAppearance
	{
		get {return m_fill;}
		set {m_fill = value;}
	}

	public DiagramColor Background {get {return m_fill;}}
	public DiagramColor BackColor {get {return m_fill;}}

	public DiagramColor Accent
	{
		get {return m_accent;}
		set {m_accent = value;}
	}

	public bool IsTransparent
	{
		get {return m_fill.IsTransparent;}
	}
	#endregion

	#region Layout
	public Colour XPadding
	{
		get {return m_xPadding;}
		set {m_xPadding = value;}
	}

	public Colour YPadding
	{
		get {return m_yPadding;}
		set {m_yPadding = value;}
	}

	public bool UsesDefaultXPadding
	{
		get {return m_xPadding.Value < 0;}
	}

	public bool UsesDefaultYPadding
	{
		get {return m_yPadding.Value < 0;}
	}

	/// <summary>
	/// Whether a lifeline runs down from the element.
	/// </summary>
	public bool IsLifelined
	{
		get {return m_lifelined;}
		set {m_lifelined = value;}
	}

	public ZLayer SeparatorLineLayer
	{
		get {return m_separatorLayer;}
		set {m_separatorLayer = value;}
	}

	public bool IsDefaultSeparatorLineLayer
	{
		get {return m_separatorLayer == ZLayer.Default;}
	}

	public string Documentation
	{
		get {return m_documentation;}
		set {m_documentation = value == null ? string.Empty : value;}
	}

	public bool HasDocumentation
	{
		get {return m_documentation.Length > 0;}
	}
	#endregion

	public void CopyFrom(AppearanceValues other)
	{
		m_text = other.m_text.Clone();
		m_line = other.m_line.Clone();
		m_border = other.m_border.Clone();
		m_fill = other.m_fill.Clone();
		m_accent = other.m_accent.Clone();
		m_xPadding = other.m_xPadding;
		m_yPadding = other.m_yPadding;
		m_lifelined = other.m_lifelined;
		m_separatorLayer = other.m_separatorLayer;
		m_documentation = other.m_documentation;
	}

	public override AppearanceSettings Clone()
	{
		AppearanceValues copy = (AppearanceValues)Activator.CreateInstance(GetType());
		copy.CopyFrom(this);
		return copy;
	}
}
