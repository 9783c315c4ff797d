// Stands in for the PDF library (O2S.Components.PDF4NET) that the PDF exporter writes with: a
// document of pages, each with a canvas for text boxes, rectangles and pictures, and bookmarks
// (outlines). Save writes a real PDF file (PDF 1.4: the standard Helvetica font, pictures as
// compressed RGB images).
using System;
using System.Collections;
using System.IO;
using System.Text;
using O2S.Components.PDF4NET.Graphics;

namespace O2S.Components.PDF4NET
{
	public enum PageOrientation
	{
		Portrait,
		Landscape
	}

	public partial class PDFViewerPreferences
	{
		public bool FitWindow { get; set; }
	}

	public partial class PDFOutline
	{
		public string Title { get; set; }
		public PDFPage DestinationPage { get; set; }
		public float TopDestination { get; set; }
	}

	public partial class PDFOutlineCollection : IEnumerable
	{
		private readonly ArrayList m_items = new ArrayList();

		public void Add(PDFOutline outline)
		{
			m_items.Add(outline);
		}

		public int Count
		{
			get { return m_items.Count; }
		}

		public PDFOutline this[int index]
		{
			get { return (PDFOutline)m_items[index]; }
		}

		public IEnumerator GetEnumerator()
		{
			return m_items.GetEnumerator();
		}
	}

	public partial class PDFDocument
	{
		private readonly ArrayList m_pages = new ArrayList();
		private readonly PDFOutlineCollection m_outlines = new PDFOutlineCollection();
		private readonly PDFViewerPreferences m_preferences = new PDFViewerPreferences();

		public PDFPage AddPage()
		{
			PDFPage page = new PDFPage();
			m_pages.Add(page);
			return page;
		}

		public int PageCount
		{
			get { return m_pages.Count; }
		}

		public PDFPage GetPage(int index)
		{
			return (PDFPage)m_pages[index];
		}

		public PDFOutlineCollection Outlines
		{
			get { return m_outlines; }
		}

		public PDFViewerPreferences ViewerPreferences
		{
			get { return m_preferences; }
		}

		public void Save(string fileName)
		{
			using (FileStream stream = new FileStream(fileName, FileMode.Create, FileAccess.Write))
				Save(stream);
		}

		/// <summary>
		/// Writes the document: catalog, page tree, each page with its content stream and
		/// pictures, the outlines, the cross-reference table and trailer.
		/// </summary>
		public void Save(Stream output)
		{
			PdfWriter writer = new PdfWriter(output);
			int catalog = writer.Reserve();
			int pagesId = writer.Reserve();
			int fontId = writer.Reserve();
			int outlinesId = m_outlines.Count > 0 ? writer.Reserve() : 0;
			writer.WriteObject(fontId, "<< /Type /Font /Subtype /Type1 /BaseFont /Helvetica /Encoding /WinAnsiEncoding >>");

			Hashtable pageIds = new Hashtable();
			StringBuilder kids = new StringBuilder();
			foreach (PDFPage page in m_pages)
			{
				int pageId = writer.Reserve();
				pageIds[page] = pageId;
				kids.Append(pageId).Append(" 0 R ");
			}
			foreach (PDFPage page in m_pages)
			{
				StringBuilder xobjects = new StringBuilder();
				int index = 0;
				foreach (PDFImageData image in page.Canvas.Images)
				{
					int imageId = writer.Reserve();
					writer.WriteStream(imageId, string.Format("<< /Type /XObject /Subtype /Image /Width {0} /Height {1} /ColorSpace /DeviceRGB /BitsPerComponent 8 /Filter /FlateDecode", image.Width, image.Height), image.CompressedPixels);
					xobjects.AppendFormat("/Im{0} {1} 0 R ", index++, imageId);
				}
				// A landscape page is its sheet turned: as wide as the sheet is high.
				bool turned = page.Orientation == PageOrientation.Landscape;
				int contentId = writer.Reserve();
				writer.WriteStream(contentId, "<<", Encoding.GetEncoding(1252).GetBytes(page.Canvas.GetContent(turned ? page.Width : page.Height)));
				string resources = string.Format("<< /Font << /F1 {0} 0 R >> /XObject << {1}>> >>", fontId, xobjects);
				writer.WriteObject((int)pageIds[page], string.Format(System.Globalization.CultureInfo.InvariantCulture,
					"<< /Type /Page /Parent {0} 0 R /MediaBox [0 0 {1:0.##} {2:0.##}] /Resources {3} /Contents {4} 0 R >>",
					pagesId, turned ? page.Height : page.Width, turned ? page.Width : page.Height, resources, contentId));
			}
			writer.WriteObject(pagesId, string.Format("<< /Type /Pages /Kids [{0}] /Count {1} >>", kids, m_pages.Count));

			if (outlinesId != 0)
			{
				int[] ids = new int[m_outlines.Count];
				for (int i = 0; i < ids.Length; i++)
					ids[i] = writer.Reserve();
				for (int i = 0; i < ids.Length; i++)
				{
					PDFOutline outline = m_outlines[i];
					StringBuilder entry = new StringBuilder();
					entry.AppendFormat("<< /Title {0} /Parent {1} 0 R", PdfWriter.Literal(outline.Title), outlinesId);
					if (i > 0) entry.AppendFormat(" /Prev {0} 0 R", ids[i - 1]);
					if (i < ids.Length - 1) entry.AppendFormat(" /Next {0} 0 R", ids[i + 1]);
					if (outline.DestinationPage != null && pageIds.ContainsKey(outline.DestinationPage))
						entry.AppendFormat(System.Globalization.CultureInfo.InvariantCulture, " /Dest [{0} 0 R /XYZ 0 {1:0.##} 0]", pageIds[outline.DestinationPage], outline.DestinationPage.Height - outline.TopDestination);
					entry.Append(" >>");
					writer.WriteObject(ids[i], entry.ToString());
				}
				writer.WriteObject(outlinesId, string.Format("<< /Type /Outlines /First {0} 0 R /Last {1} 0 R /Count {2} >>", ids[0], ids[ids.Length - 1], ids.Length));
			}
			string catalogText = outlinesId != 0
				? string.Format("<< /Type /Catalog /Pages {0} 0 R /Outlines {1} 0 R /PageMode /UseOutlines >>", pagesId, outlinesId)
				: string.Format("<< /Type /Catalog /Pages {0} 0 R >>", pagesId);
			if (m_preferences.FitWindow)
				catalogText = catalogText.Replace(" >>", " /ViewerPreferences << /FitWindow true >> >>");
			writer.WriteObject(catalog, catalogText);
			writer.Finish(catalog);
		}
	}
}
