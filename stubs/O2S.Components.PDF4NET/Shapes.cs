// Stands in for the PDF library (O2S.Components.PDF4NET.Graphics.Shapes): text alignment, picture
// proportions, and fitting text into a box.
using System;
using System.Collections;
using O2S.Components.PDF4NET.Graphics;

namespace O2S.Components.PDF4NET.Graphics.Shapes
{
	public enum TextAlign
	{
		TopLeft = 0,
		TopCenter = 1,
		TopRight = 2,
		MiddleLeft = 4,
		MiddleCenter = 5,
		MiddleRight = 6,
		BottomLeft = 8,
		BottomCenter = 9,
		TopJustified = 10
	}

	public enum KeepAspectRatio
	{
		None = 0,
		Width = 1,
		Height = 2,
		Both = 3
	}

	public partial class PDFTextBox
	{
		/// <summary>
		/// The index of the first character of the text that does not fit a box of the width and
		/// height (the text's length when it all fits).
		/// </summary>
		public static int FitText(string text, PDFFont font, float width, float height, float wordSpace, float characterSpace, bool wrap)
		{
			float lineHeight = (font.Metrics.Ascent - font.Metrics.Descent) / 1000f * font.Size;
			int lineCount = Math.Max(1, (int)Math.Floor(height / lineHeight + 0.001f));
			string[] lines = WrapLines(text, font, width, wrap);
			if (lines.Length <= lineCount)
				return text.Length;
			int length = 0;
			for (int i = 0; i < lineCount; i++)
				length += lines[i].Length;
			return Math.Min(text.Length, length);
		}

		/// <summary>
		/// The text's lines: its own line breaks, and breaks between words at the width.
		/// </summary>
		internal static string[] WrapLines(string text, PDFFont font, float width, bool wrap)
		{
			ArrayList lines = new ArrayList();
			foreach (string paragraph in (text == null ? string.Empty : text).Replace("\r\n", "\n").Split('\n'))
			{
				if (!wrap || width <= 0)
				{
					lines.Add(paragraph);
					continue;
				}
				string line = string.Empty;
				foreach (string word in paragraph.Split(' '))
				{
					string candidate = line.Length == 0 ? word : line + " " + word;
					if (line.Length > 0 && font.MeasureString(candidate) > width)
					{
						lines.Add(line + " ");
						line = word;
					}
					else
					{
						line = candidate;
					}
				}
				lines.Add(line);
			}
			return (string[])lines.ToArray(typeof(string));
		}
	}
}
