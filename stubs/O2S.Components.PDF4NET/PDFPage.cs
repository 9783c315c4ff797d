// Stands in for the PDF library (O2S.Components.PDF4NET): a page (size in points, origin at the
// top left as the exporter draws; Width and Height are the sheet's, which a landscape page shows
// turned) and its canvas.
using O2S.Components.PDF4NET.Graphics;

namespace O2S.Components.PDF4NET
{
	public partial class PDFPage
	{
		private readonly PDFGraphics m_canvas = new PDFGraphics();

		public PDFPage()
		{
			Width = 612;
			Height = 792;
		}

		public float Width { get; set; }
		public float Height { get; set; }
		public PageOrientation Orientation { get; set; }

		public PDFGraphics Canvas
		{
			get { return m_canvas; }
		}
	}
}
