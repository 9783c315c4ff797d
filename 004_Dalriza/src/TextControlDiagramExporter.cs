/*
 * Builds one RTF document for a run of diagram exports inside a TXTextControl created in code. The
 * calls have to come in order. BeginExport creates the control and a measurement Graphics. For
 * each diagram, BeginDiagramExport appends a marker made of GuidUtilities.SafeSubstitute plus the
 * diagram Guid, titles and note tables follow, and EndDiagramExport turns each preview page into a
 * PNG or metafile picture string, adding a further marker between pages. EndExport saves the RTF,
 * puts each picture after successive markers, swaps the markers for per-diagram section text and
 * stores the result in Output.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Drawing.Imaging;
using System.Drawing.Printing;
using System.IO;
using System.Windows.Forms;
using System.Text;
using TXTextControl;
using Dalriza.SDB.DiagramExport;

/// <summary>
/// Exports diagrams into a rich text document built with a text control.
/// </summary>
public class TextControlDiagramExporter : DiagramExporterBase
{
	#region Fields

	/// <summary>
	/// Encoded picture strings, one per preview page, kept in the same order as the markers that
	/// EndExport places them after.
	/// </summary>
	private ArrayList m_ImageFiles = new ArrayList();
	private TextControl m_TextControl;
	private string m_Output;
	/// <summary>
	/// Id of the table currently being filled. It is incremented before each new table, so the
	/// first table gets 11, and the note methods look up only this latest id.
	/// </summary>
	private int m_NextTableID = 10;
	/// <summary>
	/// One DiagramExport2 per diagram, in BeginDiagramExport order; only the first has IsFirst set,
	/// which changes its section text.
	/// </summary>
	private ArrayList m_Documents = new ArrayList();
	/// <summary>
	/// Graphics used for PNG output, in hundredths of an inch; metafile output uses
	/// m_MetafileGraphics, which comes from the caller.
	/// </summary>
	private Graphics m_MeasurementGraphics;
	private Graphics m_MetafileGraphics;

	#endregion // Fields

	#region Constructors

	public TextControlDiagramExporter()
	{
	}

	#endregion Constructors

	#region Overrides

	/// <summary>
	/// base.BeginExport runs first. MetafileGraphics has to be set before this call for its units
	/// to become hundredths of an inch; if it is set later, it keeps its own units.
	/// </summary>
	public override void BeginExport()
	{
		base.BeginExport();

		m_TextControl = new TextControl();
		// CreateControl creates the control's handle before CreateGraphics is called on it.
		m_TextControl.CreateControl();

		m_MeasurementGraphics = m_TextControl.CreateGraphics();
		// A PageScale of 0.01 with PageUnit Inch makes one unit a hundredth of an inch; for
		// example, an 8.5 inch width measures 850.
		m_MeasurementGraphics.PageScale = 0.01F;
		m_MeasurementGraphics.PageUnit = GraphicsUnit.Inch;

		if (m_MetafileGraphics != null)
		{
			m_MetafileGraphics.PageScale = 0.01F;
			m_MetafileGraphics.PageUnit = GraphicsUnit.Inch;
		}
	}

	/// <summary>
	/// Records the diagram's paper size, margins and orientation from the document's default page
	/// settings, and marks the first diagram. It then appends the marker where the diagram's first
	/// page picture and section text will later go.
	/// </summary>
	public override void BeginDiagramExport(PrintDocument document, Guid diagramGUID, string diagramName, string diagramURL, string diagramPath, string diagramDescription, ref bool cancel, ref bool showExportResults)
	{
		base.BeginDiagramExport (document, diagramGUID, diagramName, diagramURL, diagramPath, diagramDescription, ref cancel, ref showExportResults);

		DiagramExport2 info = new DiagramExport2(diagramGUID, diagramName, DiagramExport2.GetPaperSize(document.DefaultPageSettings), document.DefaultPageSettings.Margins, document.DefaultPageSettings.Landscape);
		if (m_Documents.Count == 0)
		{
			info.IsFirst = true;
		}

		m_Documents.Add(info);
		
		m_TextControl.Selection.Start = m_TextControl.Text.Length;
		// The marker is the prefix plus the Guid in its default 36-character form, and
		// AppendUntilMarker depends on that exact length.
		m_TextControl.Selection.Text = GuidUtilities.SafeSubstitute + diagramGUID.ToString();
	}

	/// <summary>
	/// Adds a one-row, two-column table at the end of the text under the next id;
	/// CompleteDiagramHeaderDocumentation later removes that first row, which is only a
	/// placeholder.
	/// </summary>
	public override void BeginDiagramHeaderDocumentation(Guid diagramGUID, int pageWidth)
	{
		base.BeginDiagramHeaderDocumentation (diagramGUID, pageWidth);

		m_TextControl.Selection.Start = m_TextControl.Text.Length;

		m_TextControl.Selection.Start = m_TextControl.Text.Length;
		m_NextTableID++;
		m_TextControl.Tables.Add(1, 2, m_NextTableID);
		
		m_TextControl.Selection.Start = m_TextControl.Selection.Start - 1;
	}

	/// <summary>
	/// Adds one bordered row after the last row, with a subject cell of 150 hundredths of an inch
	/// and a text cell filling the rest of pageWidth. For example, with pageWidth 9360 and a
	/// subject width of 2160, the text cell gets 7200.
	/// </summary>
	public override void AddDiagramHeaderDocumentationNote(string noteSubject, string noteText, int pageWidth)
	{
		base.AddDiagramHeaderDocumentationNote (noteSubject, noteText, pageWidth);

		TXTextControl.Table table = m_TextControl.Tables.GetItem(m_NextTableID);

		// The caret is placed in the last row before Rows.Add, so that the new row is added after
		// it.
		int startPosition = table.Cells.GetItem(table.Rows.Count, 1).Start;
		m_TextControl.Selection.Start = startPosition;

		// The cells' widths are twips (as the text control takes them), as the caller gives the page's
		// width; the subject column is 150 hundredths of an inch.
		int pageWidthInMillimeters = pageWidth;
		int subjectWidth = DiagramExport2.ToTwips(150);
		pageWidthInMillimeters -= subjectWidth;
		
		table.Rows.Add(TableAddPosition.After, 1);

		TXTextControl.TableRow row = table.Rows.GetItem(table.Rows.Count);
		TableCell cell = table.Cells.GetItem(row.Row, 1);

		cell.Text = noteSubject;
		cell.Width = subjectWidth;
		cell.CellFormat.BottomBorderWidth = 1;
		cell.CellFormat.TopBorderWidth = 1;
		cell.CellFormat.LeftBorderWidth = 1;
		cell.CellFormat.RightBorderWidth = 1;

		cell = table.Cells.GetItem(row.Row, 2);
		cell.Text = noteText;
		cell.Width = pageWidthInMillimeters;
		cell.CellFormat.BottomBorderWidth = 1;
		cell.CellFormat.TopBorderWidth = 1;
		cell.CellFormat.LeftBorderWidth = 1;
		cell.CellFormat.RightBorderWidth = 1;
	}

	/// <summary>
	/// Deletes the placeholder row and then appends GuidUtilities.ParagraphMark at the end of the
	/// text; EndExport later replaces every ParagraphMark in the RTF.
	/// </summary>
	public override void CompleteDiagramHeaderDocumentation(Guid diagramGUID)
	{
		base.CompleteDiagramHeaderDocumentation (diagramGUID);

		TXTextControl.Table table = m_TextControl.Tables.GetItem(m_NextTableID);

		// remove the first (empty) row
		table.Rows.GetItem(1).Select();
		table.Rows.Remove();

		m_TextControl.Selection.Start = m_TextControl.Text.Length;
		m_TextControl.Selection.Text = GuidUtilities.ParagraphMark;
	}

	/// <summary>
	/// Snapshots the caret's formatting and applies the run's non-default font and colours. It then
	/// writes the title and the string from DecodeString, and restores the snapshot so that later
	/// text does not take on the title's styling.
	/// </summary>
	public override void AddDiagramTitleBeforeDiagram(Guid diagramGUID, string title, ContentLayout run)
	{
		m_TextControl.Selection.Start = m_TextControl.Text.Length;
		object fontFormat = SelectionFormatter.Snapshot(m_TextControl.Selection);

		this.ApplyTextFormat(run);

		m_TextControl.Selection.Text = title;
		m_TextControl.Selection.Text = StringDecoder.DecodeString("P");

		SelectionFormatter.ApplyFormatting(m_TextControl.Selection, fontFormat);
	}

	/// <summary>
	/// Follows the same steps as the title method, this time for the description.
	/// </summary>
	public override void AddDiagramDescriptionBeforeDiagram(Guid diagramGUID, string description, ContentLayout run)
	{
		m_TextControl.Selection.Start = m_TextControl.Text.Length;
		object fontFormat = SelectionFormatter.Snapshot(m_TextControl.Selection);

		this.ApplyTextFormat(run);

		m_TextControl.Selection.Text = description;
		m_TextControl.Selection.Text = StringDecoder.DecodeString("P");

		SelectionFormatter.ApplyFormatting(m_TextControl.Selection, fontFormat);
	}

	/// <summary>
	/// PNG output measures on the control's Graphics; metafile output measures on MetafileGraphics,
	/// which is null unless the caller has set it.
	/// </summary>
	public override Graphics GetMeasurementGraphics()
	{
		if (this.IsPortableNetworkGraphic)
		{
			return m_MeasurementGraphics;
		}
		else
		{
			return m_MetafileGraphics;
		}
	}

	/// <summary>
	/// Does nothing, because both Graphics belong to this exporter and are freed in EndExport or
	/// Dispose.
	/// </summary>
	public override void ReleaseMeasurementGraphics(Graphics graphics)
	{
	}

	/// <summary>
	/// Sets the render area on the print controller before the base class handles the page
	/// settings.
	/// </summary>
	public override void QueryPageSettings(int pageNumber, QueryPageSettingsEventArgs eventArgs, Size pageSize, int documentationIndent)
	{
		this.PrintController.SetRenderArea(pageSize, documentationIndent);
		base.QueryPageSettings(pageNumber, eventArgs, pageSize, documentationIndent);
	}

	public override PrintPageEventArgs BeginDiagramPage(int pageNumber, PrintPageEventArgs eventArgs)
	{
		return base.BeginDiagramPage(pageNumber, eventArgs);
	}

	/// <summary>
	/// Turns each preview page into a picture string, in page order. Between pages it appends a
	/// page break and another marker for the same diagram, so that each page has its own marker for
	/// AppendUntilMarker; after the last page it appends a ParagraphMark instead. It then releases
	/// the preview pages and clears the controller.
	/// </summary>
	public override void EndDiagramExport(Guid diagramGUID)
	{
		base.EndDiagramExport(diagramGUID);

		if (this.PrintController != null)
		{
			PreviewPageInfo[] pageInfos = this.PrintController.GetPreviewPageInfo();
			int index = 0;

			foreach (PreviewPageInfo pageInfo in pageInfos)
			{
				m_TextControl.Selection.Start = m_TextControl.Text.Length;

				if (this.IsPortableNetworkGraphic)
				{
					Bitmap image = (Bitmap)pageInfo.Image;
					string imageFilePath = this.EncodeBitmap(image);
					m_ImageFiles.Add(imageFilePath);
				}
				else
				{
					Metafile image = (Metafile)pageInfo.Image;
					// SaveMetafile supplies the bytes. If it gives null, EncodeMetafile returns an
					// empty string, and that empty string is still added so pictures and markers
					// stay in step.
					string imageFilePath = this.EncodeMetafile(image, this.PrintController.SaveMetafile(image));
					m_ImageFiles.Add(imageFilePath);
				}

				m_TextControl.Selection.Start = m_TextControl.Text.Length;
				if (index < pageInfos.Length - 1)
				{
					this.m_TextControl.Selection.Text = GuidUtilities.PageBreak2 + GuidUtilities.EndParagraph;
					// The next page's picture goes at its own marker, in the diagram's section.
					this.m_TextControl.Selection.Text = GuidUtilities.SafeSubstitute + diagramGUID.ToString();
				}
				else
				{
					this.m_TextControl.Selection.Text = GuidUtilities.ParagraphMark;
				}

				index++;
			}

			this.PrintController.ReleasePreviewPages();

			this.SetPrintController(null);
		}
	}

	/// <summary>
	/// Opens a documentation table in the same way as the header table. Associationatype chooses
	/// what goes before it: a ParagraphMark when true, or otherwise the string from DecodeString.
	/// </summary>
	public override void BeginDiagramDocumentation(Guid diagramGUID, int pageWidth, bool Associationatype)
	{
		base.BeginDiagramDocumentation (diagramGUID, pageWidth, Associationatype);

		m_TextControl.Selection.Start = m_TextControl.Text.Length;

		if (Associationatype)
		{
			m_TextControl.Selection.Start = m_TextControl.Text.Length;
			m_TextControl.Selection.Text = GuidUtilities.ParagraphMark;
		}
		else
		{
			m_TextControl.Selection.Text = StringDecoder.DecodeString("PP");
		}

		m_TextControl.Selection.Start = m_TextControl.Text.Length;
		m_NextTableID++;
		m_TextControl.Tables.Add(1, 2, m_NextTableID);
		
		m_TextControl.Selection.Start = m_TextControl.Selection.Start - 1;
	}

	/// <summary>
	/// Unlike the header version, this neither calls the base method nor sets the subject width.
	/// The text cell gets pageWidth minus the width of the last row's first cell; for example, 9360
	/// minus 2160 gives 7200.
	/// </summary>
	public override void AddDiagramDocumentationNote(string noteSubject, string noteText, int pageWidth)
	{
		TXTextControl.Table table = m_TextControl.Tables.GetItem(m_NextTableID);

		int startPosition = table.Cells.GetItem(table.Rows.Count, 1).Start;
		m_TextControl.Selection.Start = startPosition;

		int pageWidthInMillimeters = pageWidth;
		pageWidthInMillimeters -= table.Cells.GetItem(table.Rows.Count, 1).Width;
		
		table.Rows.Add(TableAddPosition.After, 1);

		TXTextControl.TableRow row = table.Rows.GetItem(table.Rows.Count);
		TableCell cell = table.Cells.GetItem(row.Row, 1);

		cell.Text = noteSubject;
		cell.CellFormat.BottomBorderWidth = 1;
		cell.CellFormat.TopBorderWidth = 1;
		cell.CellFormat.LeftBorderWidth = 1;
		cell.CellFormat.RightBorderWidth = 1;

		cell = table.Cells.GetItem(row.Row, 2);
		cell.Text = noteText;
		cell.Width = pageWidthInMillimeters;
		cell.CellFormat.BottomBorderWidth = 1;
		cell.CellFormat.TopBorderWidth = 1;
		cell.CellFormat.LeftBorderWidth = 1;
		cell.CellFormat.RightBorderWidth = 1;
	}

	/// <summary>
	/// Removes the placeholder first row and moves the caret to the end. Unlike the header version,
	/// it appends no ParagraphMark and calls no base method.
	/// </summary>
	public override void CompleteDiagramDocumentation(Guid diagramGUID)
	{
		TXTextControl.Table table = m_TextControl.Tables.GetItem(m_NextTableID);

		// remove the first (empty) row
		table.Rows.GetItem(1).Select();
		table.Rows.Remove();

		m_TextControl.Selection.Start = m_TextControl.Text.Length;
	}

	/// <summary>
	/// Saves the control as RTF and walks it once. For each picture string in order, it copies the
	/// text up to and including the next marker and then the picture; the rest of the text is
	/// copied as it is. Any pictures beyond the number of markers are dropped, because
	/// AppendUntilMarker does not move when no marker is found.
	/// </summary>
	public override void EndExport()
	{
		// save the resulting control text as rich text format
		string base64Text;
		m_TextControl.Save(out base64Text, StringStreamType.RichTextFormat);

		StringBuilder builder = new StringBuilder();

		int rtfStartIndex = 0;
		foreach (string imagePath in m_ImageFiles)
		{
			rtfStartIndex = this.AppendUntilMarker(rtfStartIndex, imagePath, base64Text, builder);
		}

		if (rtfStartIndex < base64Text.Length)
		{
			builder.Append(base64Text.Substring(rtfStartIndex, base64Text.Length - rtfStartIndex));
		}

		// Every marker of a diagram, including those added between pages, is replaced by that
		// diagram's section text.
		foreach (DiagramExport2 documentInformation in m_Documents)
		{
			this.AppendDiagramItem(builder, documentInformation);
		}

		builder.Replace(GuidUtilities.ParagraphMark, StringDecoder.DecodeString("\u0006*;=?"));

		m_Output = builder.ToString();

		base.EndExport();

		//release resources
		if (m_MeasurementGraphics != null)
		{
			m_MeasurementGraphics.Dispose();
			m_MeasurementGraphics = null;
		}
	}

	/// <summary>
	/// Each resource is null-checked and then cleared, so calling this after EndExport, or twice,
	/// never disposes the same object again. It also disposes the caller-set MetafileGraphics.
	/// </summary>
	public override void Dispose()
	{
		if (m_TextControl != null)
		{
			m_TextControl.Dispose();
			m_TextControl = null;
		}

		if (m_MetafileGraphics != null)
		{
			m_MetafileGraphics.Dispose();
			m_MetafileGraphics = null;
		}

		if (m_MeasurementGraphics != null)
		{
			m_MeasurementGraphics.Dispose();
			m_MeasurementGraphics = null;
		}

		if (this.PrintController != null)
		{
			this.PrintController.ReleasePreviewPages();
			this.SetPrintController(null);
		}

		base.Dispose ();
	}
	
	/// <summary>
	/// Gives the print controller the Graphics that fits the format: the measurement Graphics for
	/// PNG, and MetafileGraphics otherwise.
	/// </summary>
	protected override PrintController CreatePrintController()
	{
		bool portableNetworkGraphic = this.ImageExportFormat == DiagramImageExportFormat.PortableNetworkGraphics;
		if (portableNetworkGraphic)
		{
			return new DiagramPrintController(m_MeasurementGraphics, portableNetworkGraphic);
		}
		else
		{
			return new DiagramPrintController(m_MetafileGraphics, portableNetworkGraphic);
		}
	}

	#endregion Overrides

	#region Helpers

	/// <summary>
	/// Saves the bitmap as PNG into memory and reads it back to get the width and height for the
	/// picture header. It then appends every PNG byte through UtilityClass.AppendByte, followed by
	/// a closing string. The stream is closed in finally.
	/// </summary>
	protected string EncodeBitmap(Bitmap bitmap)
	{
		MemoryStream stream = new MemoryStream();
		try
		{
			bitmap.Save(stream, ImageFormat.Png);
			stream.Seek(0, SeekOrigin.Begin);

			StringBuilder builder = new StringBuilder();

			using (System.Drawing.Image image = System.Drawing.Image.FromStream(stream))
			{
				builder.Append(StringDecoder.DecodeString("!\u0006*39.\u0006*4=863*\u0006*39-"));
				builder.Append(image.Width);
				builder.Append(StringDecoder.DecodeString("\u0006*392"));
				builder.Append(image.Height);
				builder.Append(StringDecoder.DecodeString("z"));

				stream.Seek(0, SeekOrigin.Begin);
				byte[] buffer = stream.ToArray();
				foreach (byte b in buffer)
				{
					UtilityClass.AppendByte(b, builder);
				}

				builder.Append(StringDecoder.DecodeString("'"));
			}

			return builder.ToString();
		}
		finally
		{
			stream.Close();
		}
	}

	/// <summary>
	/// Returns an empty string when buffer is null. Otherwise it writes a picture header and every
	/// byte of the buffer from its start; the metafile argument itself is never read.
	/// </summary>
	protected string EncodeMetafile(Metafile metafile, MemoryStream buffer)
	{
		// save the image file
		if (buffer != null)
		{
			StringBuilder builder = new StringBuilder();

			try
			{
				builder.Append(StringDecoder.DecodeString("!\u0006*39.\u0006?7<863*"));
				builder.Append(StringDecoder.DecodeString("z"));

				buffer.Seek(0, SeekOrigin.Begin);
				foreach (byte b in buffer.ToArray())
				{
					UtilityClass.AppendByte(b, builder);
				}

				builder.Append(StringDecoder.DecodeString("'"));
			}
			catch (Exception)
			{
			}

			return builder.ToString();
		}
		else
		{
			return string.Empty;
		}
	}

	/// <summary>
	/// Finds the next marker at or after rtfStartIndex, copies the text up to the end of that
	/// marker, and then the picture. It returns the index just past the marker, or rtfStartIndex
	/// unchanged if there is none. For example, with a start of 0, a marker at 100 and a prefix
	/// length of 5, markerEnd is 100+5+36=141.
	/// </summary>
	protected int AppendUntilMarker(int rtfStartIndex, string imagePath, string rtfText, StringBuilder resultBuilder)
	{
		int imageReplacementIndex = rtfText.IndexOf(GuidUtilities.SafeSubstitute, rtfStartIndex);
		if (imageReplacementIndex < 0)
			return rtfStartIndex;

		// The whole marker (prefix and diagram id) stays for AppendDiagramItem; the picture follows it.
		int markerEnd = imageReplacementIndex + GuidUtilities.SafeSubstitute.Length + Guid.Empty.ToString().Length;
		resultBuilder.Append(rtfText.Substring(rtfStartIndex, markerEnd - rtfStartIndex));
		resultBuilder.Append(imagePath);

		return markerEnd;
	}

	/// <summary>
	/// StringBuilder.Replace replaces every occurrence, so one call covers all of this diagram's
	/// page markers.
	/// </summary>
	protected void AppendDiagramItem(StringBuilder builder, DiagramExport2 info)
	{
		string markerText = this.BuildDiagramTag(info);
		builder.Replace(GuidUtilities.SafeSubstitute + info.DiagramId.ToString(), markerText);
	}

	/// <summary>
	/// The first diagram gets one prefix and later diagrams get another; landscape adds a further
	/// piece. The page size including margins is converted from pixels to millimetres and appended
	/// in the form ",CX=210,CY=297".
	/// </summary>
	protected string BuildDiagramTag(DiagramExport2 info)
	{
		StringBuilder builder = new StringBuilder();
		if (info.IsFirst == true)
		{
			builder.Append(StringDecoder.DecodeString("\u0006)?9.>\u0006)81454?"));
		}
		else
		{
			builder.Append(StringDecoder.DecodeString("\u0006)?9.\u0006)?9.>\u0006)81*;=?"));
		}

		if (info.ControlPageLandscape)
			builder.Append(StringDecoder.DecodeString("\u000664>)9*)\"4"));

		int pageWidthInMM = DrawingHelpers.LineDrawer.ConvertPixelToMillimeters(info.PageSizeIncludingMargins.Width);
		int pageHeightInMM = DrawingHelpers.LineDrawer.ConvertPixelToMillimeters(info.PageSizeIncludingMargins.Height);
		builder.AppendFormat(",CX={0},CY={1}", pageWidthInMM.ToString(), pageHeightInMM.ToString());

		return builder.ToString();
	}

	/// <summary>
	/// Copies only the non-default parts of the run's appearance onto the selection, so anything
	/// left at default keeps the formatting already at the caret. Check states convert to bool with
	/// false as the fallback, and underline becomes either single or none.
	/// </summary>
	protected void ApplyTextFormat(ContentLayout run)
	{
		if (!run.Appearance.IsDefault)
		{
			FontInfo fontInfo = run.Appearance.FontData;
			if (!fontInfo.IsNameDefault)
			{
				m_TextControl.Selection.FontName = fontInfo.Name;
			}

			if (!fontInfo.IsSizeDefault)
			{
				m_TextControl.Selection.FontSize = DrawingHelpers.LineDrawer.ToFontSize(fontInfo.Size);
			}

			if (!fontInfo.IsBoldDefault)
			{
				m_TextControl.Selection.Bold = CheckStateConverter.ToBoolean(fontInfo.Bold, false);
			}

			if (!fontInfo.IsItalicDefault)
			{
				m_TextControl.Selection.Italic = CheckStateConverter.ToBoolean(fontInfo.Italic, false);
			}

			if (!fontInfo.IsUnderlineDefault)
			{
				if (CheckStateConverter.ToBoolean(fontInfo.Underline, false))
				{
					m_TextControl.Selection.Underline = FontUnderlineStyle.Single;
				}
				else
				{
					m_TextControl.Selection.Underline = FontUnderlineStyle.None;
				}
			}

			if (!fontInfo.IsStrikeoutDefault)
			{
				m_TextControl.Selection.Strikeout = CheckStateConverter.ToBoolean(fontInfo.Strikeout, false);
			}

			if (!run.Appearance.IsForeColorDefault)
			{
				Color foreColor = run.Appearance.ForeColor.ToColor();
				m_TextControl.Selection.ForeColor = foreColor;
			}

			if (!run.Appearance.ForeColor.BackColor.IsDefault)
			{
				Color backColor = run.Appearance.ForeColor.BackColor.ToColor();
				m_TextControl.Selection.TextBackColor = backColor;
			}
		}
	}

	#endregion
	#region Properties

	public TextControl TextControl
	{
		get
		{
			return m_TextControl;
		}
	}

	/// <summary>
	/// Worked out from ImageExportFormat on each read; only PortableNetworkGraphics counts as true.
	/// </summary>
	public bool IsPortableNetworkGraphic
	{
		get
		{
			return this.ImageExportFormat == DiagramImageExportFormat.PortableNetworkGraphics;
		}
	}

	/// <summary>
	/// Has to be set before BeginExport to get hundredth-inch units; Dispose disposes whatever is
	/// stored here.
	/// </summary>
	public Graphics MetafileGraphics
	{
		get
		{
			return m_MetafileGraphics;
		}

		set
		{
			m_MetafileGraphics = value;
		}
	}

	/// <summary>
	/// Null until EndExport has run.
	/// </summary>
	public string Output
	{
		get
		{
			return m_Output;
		}
	}

	/// <summary>
	/// Hides the base property behind a cast, so the base controller has to be a
	/// DiagramPrintController or null; any other type throws on access.
	/// </summary>
	protected new DiagramPrintController PrintController
	{
		get
		{
			return (DiagramPrintController)base.PrintController;
		}
	}

	#endregion
}
