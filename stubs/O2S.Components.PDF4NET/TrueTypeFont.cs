// Stands in for the PDF library (O2S.Components.PDF4NET.Graphics.Fonts): a font made from a
// Windows font (written as the standard Helvetica at the font's size).
namespace O2S.Components.PDF4NET.Graphics.Fonts
{
	public partial class TrueTypeFont : O2S.Components.PDF4NET.Graphics.PDFFont
	{
		public TrueTypeFont(System.Drawing.Font font, bool embed) : base(font.SizeInPoints)
		{
		}
	}
}
