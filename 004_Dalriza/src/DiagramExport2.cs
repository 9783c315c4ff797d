using System;
using System.Drawing;
using System.Drawing.Printing;

/// <summary>
/// What an exporter keeps of one exported diagram: its id and label, its titles, and the page
/// it is laid out on (size and margins in twips, landscape or not).
/// </summary>
public class DiagramExport2
{
	private Guid m_diagramId;
	private string m_label;
	private Size m_pageSize;
	private Margins m_margins;
	private bool m_landscape;
	private bool m_first;
	private string m_title = string.Empty;
	private string m_subtitle = string.Empty;
	private string m_description = string.Empty;
	private string m_labelDescription1 = string.Empty;
	private string m_labelDescription2 = string.Empty;
	private string m_labelDescription3 = string.Empty;

	/// <param name="pageSize">The page's size in hundredths of an inch (the paper, turned for landscape,
	/// as GetPaperSize gives it).</param>
	/// <param name="margins">The margins in hundredths of an inch.</param>
	public DiagramExport2(Guid diagramId, string label, Size pageSize, Margins margins, bool landscape)
	{
		m_diagramId = diagramId;
		m_label = label == null ? string.Empty : label;
		m_pageSize = pageSize;
		m_margins = margins == null ? new Margins() : (Margins)margins.Clone();
		m_landscape = landscape;
	}

	public Guid DiagramId
	{
		get {return m_diagramId;}
	}

	public string GetDiagramLabel()
	{
		return m_label;
	}

	/// <summary>
	/// True for the first diagram of an export.
	/// </summary>
	public bool IsFirst
	{
		get {return m_first;}
		set {m_first = value;}
	}

	public string DiagramTitle
	{
		get {return m_title;}
	}

	public void SetDiagramTitle(string title)
	{
		m_title = title == null ? string.Empty : title;
	}

	public void SetDiagramSubtitle(string subtitle)
	{
		m_subtitle = subtitle == null ? string.Empty : subtitle;
	}

	public void SetDiagramDescription(string description)
	{
		m_description = description == null ? string.Empty : description;
	}

	public string DiagramSubtitle
	{
		get {return m_subtitle;}
	}

	public string DiagramDescription
	{
		get {return m_description;}
	}

	/// <summary>
	/// The texts that label the diagram in the export (the first names its bookmark).
	/// </summary>
	public string LabelInformationDescription1
	{
		get {return m_labelDescription1;}
	}

	public void SetLabelInformationDescription1(string text) {m_labelDescription1 = text == null ? string.Empty : text;}
	public void SetLabelInformationDescription2(string text) {m_labelDescription2 = text == null ? string.Empty : text;}
	public void SetLabelInformationDescription3(string text) {m_labelDescription3 = text == null ? string.Empty : text;}

	/// <summary>
	/// The page's size with its margins, in hundredths of an inch.
	/// </summary>
	public Size PageSizeIncludingMargins
	{
		get {return m_pageSize;}
	}

	/// <summary>
	/// The page's size in twips.
	/// </summary>
	public Size ControlPageSize
	{
		get {return new Size(ToTwips(m_pageSize.Width), ToTwips(m_pageSize.Height));}
	}

	/// <summary>
	/// The page's margins in twips.
	/// </summary>
	public Margins ControlPageMargins
	{
		get {return new Margins(ToTwips(m_margins.Left), ToTwips(m_margins.Right), ToTwips(m_margins.Top), ToTwips(m_margins.Bottom));}
	}

	public bool ControlPageLandscape
	{
		get {return m_landscape;}
	}

	/// <summary>
	/// The paper of the page settings in hundredths of an inch, turned for landscape (their Bounds
	/// is the paper under .NET, but under Mono only the part inside the margins).
	/// </summary>
	public static Size GetPaperSize(PageSettings settings)
	{
		PaperSize paper = settings.PaperSize;
		return settings.Landscape ? new Size(paper.Height, paper.Width) : new Size(paper.Width, paper.Height);
	}

	/// <summary>
	/// Hundredths of an inch to twips (1/1440 inch).
	/// </summary>
	public static int ToTwips(int hundredths)
	{
		return hundredths * 1440 / 100;
	}
}
