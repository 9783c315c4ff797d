// Stands in for the PDF library (O2S.Components.PDF4NET.Graphics): the page canvas (text boxes,
// rectangles, pictures; y grows downwards from the page's top), colours, pens, brushes, fonts.
using System;
using System.Collections;
using System.Drawing;
using System.Drawing.Imaging;
using System.Globalization;
using System.IO;
using System.IO.Compression;
using System.Text;
using O2S.Components.PDF4NET.Graphics.Shapes;

namespace O2S.Components.PDF4NET.Graphics
{
	public partial class PDFColor
	{
		public PDFColor(Color color)
		{
			Color = color;
		}

		public Color Color { get; private set; }

		internal string Operands
		{
			get { return string.Format(CultureInfo.InvariantCulture, "{0:0.###} {1:0.###} {2:0.###}", Color.R / 255.0, Color.G / 255.0, Color.B / 255.0); }
		}
	}

	public partial class PDFPen
	{
		public PDFPen(PDFColor color, float width)
		{
			Color = color;
			Width = width;
		}

		public PDFColor Color { get; private set; }
		public float Width { get; private set; }
	}

	public partial class PDFBrush
	{
		public PDFBrush(PDFColor color)
		{
			Color = color;
		}

		public PDFColor Color { get; private set; }
	}

	public partial class PDFFontMetrics
	{
		/// <summary>Height above the base line, in thousandths of the size.</summary>
		public float Ascent { get; internal set; }
		/// <summary>Depth below the base line (negative), in thousandths of the size.</summary>
		public float Descent { get; internal set; }
	}

	/// <summary>
	/// A font of the canvas: the standard Helvetica at a size; widths are Helvetica's average.
	/// </summary>
	public partial class PDFFont
	{
		private readonly PDFFontMetrics m_metrics = new PDFFontMetrics();

		public PDFFont(float size)
		{
			Size = size;
			m_metrics.Ascent = 718;
			m_metrics.Descent = -207;
		}

		public float Size { get; set; }

		public PDFFontMetrics Metrics
		{
			get { return m_metrics; }
		}

		/// <summary>
		/// The width of a text in points.
		/// </summary>
		public float MeasureString(string text)
		{
			float width = 0;
			foreach (char c in text)
				width += CharWidth(c);
			return width * Size / 1000f;
		}

		private static float CharWidth(char c)
		{
			if (c == ' ') return 278;
			if (c == 'i' || c == 'l' || c == 'j' || c == '.' || c == ',' || c == '\'' || c == '|' || c == '!') return 250;
			if (c == 'm' || c == 'w' || c == 'M' || c == 'W') return 833;
			if (char.IsUpper(c)) return 667;
			if (char.IsDigit(c)) return 556;
			return 556;
		}
	}

	internal partial class PDFImageData
	{
		public int Width;
		public int Height;
		public byte[] CompressedPixels;
	}

	public partial class PDFGraphics
	{
		private readonly StringBuilder m_content = new StringBuilder();
		private readonly ArrayList m_images = new ArrayList();
		private readonly ArrayList m_pending = new ArrayList();

		internal ArrayList Images
		{
			get { return m_images; }
		}

		/// <summary>
		/// The page's content stream for a page of the height (the canvas's y turned upwards).
		/// </summary>
		internal string GetContent(float pageHeight)
		{
			StringBuilder content = new StringBuilder();
			foreach (object[] op in m_pending)
				content.Append(((Func<float, string>)op[0])(pageHeight));
			return content.ToString();
		}

		public void DrawRectangle(PDFPen pen, float x, float y, float width, float height)
		{
			m_pending.Add(new object[] {(Func<float, string>)(h => string.Format(CultureInfo.InvariantCulture,
				"q {0} RG {1:0.##} w {2:0.##} {3:0.##} {4:0.##} {5:0.##} re S Q\n", pen.Color.Operands, pen.Width, x, h - y - height, width, height))});
		}

		/// <summary>
		/// Writes a text wrapped in a box; what does not fit the box's height is left out.
		/// </summary>
		public void DrawTextBox(string text, PDFFont font, PDFPen pen, PDFBrush brush, float x, float y, float width, float height, double rotation, TextAlign align, bool wrap, float wordSpace)
		{
			string[] lines = PDFTextBox.WrapLines(text, font, width, wrap);
			float lineHeight = (font.Metrics.Ascent - font.Metrics.Descent) / 1000f * font.Size;
			string color = brush != null ? brush.Color.Operands : "0 0 0";
			m_pending.Add(new object[] {(Func<float, string>)(h =>
			{
				StringBuilder ops = new StringBuilder();
				float top = y;
				foreach (string line in lines)
				{
					if (top + lineHeight > y + height + 0.01f && top > y)
						break;
					float baseline = h - top - font.Metrics.Ascent / 1000f * font.Size;
					ops.AppendFormat(CultureInfo.InvariantCulture, "BT {0} rg /F1 {1:0.##} Tf {2:0.##} {3:0.##} Td {4} Tj ET\n", color, font.Size, x, baseline, O2S.Components.PDF4NET.PdfWriter.Literal(line));
					top += lineHeight;
				}
				return ops.ToString();
			})});
		}

		/// <summary>
		/// Draws a picture in a box, keeping its proportions (the quality is that of the picture).
		/// </summary>
		public void DrawImage(Image image, float x, float y, float width, float height, double rotation, KeepAspectRatio keepAspectRatio, long quality)
		{
			DrawImage(image, x, y, width, height, rotation, keepAspectRatio);
		}

		/// <summary>
		/// Draws a picture in a box, keeping its proportions.
		/// </summary>
		public void DrawImage(Image image, float x, float y, float width, float height, double rotation, KeepAspectRatio keepAspectRatio)
		{
			PDFImageData data = Encode(image);
			int index = m_images.Count;
			m_images.Add(data);
			float drawWidth = width;
			float drawHeight = height;
			if (keepAspectRatio != KeepAspectRatio.None && data.Width > 0 && data.Height > 0)
			{
				float scale = Math.Min(width / data.Width, height / data.Height);
				drawWidth = data.Width * scale;
				drawHeight = data.Height * scale;
			}
			m_pending.Add(new object[] {(Func<float, string>)(h => string.Format(CultureInfo.InvariantCulture,
				"q {0:0.##} 0 0 {1:0.##} {2:0.##} {3:0.##} cm /Im{4} Do Q\n", drawWidth, drawHeight, x, h - y - drawHeight, index))});
		}

		private static PDFImageData Encode(Image image)
		{
			using (Bitmap bitmap = new Bitmap(image))
			{
				PDFImageData data = new PDFImageData();
				data.Width = bitmap.Width;
				data.Height = bitmap.Height;
				byte[] pixels = new byte[bitmap.Width * bitmap.Height * 3];
				int i = 0;
				for (int row = 0; row < bitmap.Height; row++)
				{
					for (int col = 0; col < bitmap.Width; col++)
					{
						Color c = bitmap.GetPixel(col, row);
						int a = c.A;
						pixels[i++] = (byte)((c.R * a + 255 * (255 - a)) / 255);
						pixels[i++] = (byte)((c.G * a + 255 * (255 - a)) / 255);
						pixels[i++] = (byte)((c.B * a + 255 * (255 - a)) / 255);
					}
				}
				data.CompressedPixels = Zlib(pixels);
				return data;
			}
		}

		/// <summary>
		/// Data in the zlib format (the deflate data with its header and Adler-32 check).
		/// </summary>
		private static byte[] Zlib(byte[] data)
		{
			using (MemoryStream output = new MemoryStream())
			{
				output.WriteByte(0x78);
				output.WriteByte(0x9C);
				using (DeflateStream deflate = new DeflateStream(output, CompressionMode.Compress, true))
					deflate.Write(data, 0, data.Length);
				uint a = 1, b = 0;
				foreach (byte d in data)
				{
					a = (a + d) % 65521;
					b = (b + a) % 65521;
				}
				uint adler = (b << 16) | a;
				output.WriteByte((byte)(adler >> 24));
				output.WriteByte((byte)(adler >> 16));
				output.WriteByte((byte)(adler >> 8));
				output.WriteByte((byte)adler);
				return output.ToArray();
			}
		}
	}
}
