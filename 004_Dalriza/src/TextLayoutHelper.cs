using System.Drawing;
using O2S.Components.PDF4NET;
using O2S.Components.PDF4NET.Graphics;
using O2S.Components.PDF4NET.Graphics.Shapes;

/// <summary>
/// Helper methods for laying out text with PDF4NET.
/// </summary>
public class TextLayoutHelper
{
	/// <summary>
	/// This class is of a static nature and should not be instantiated.
	/// </summary>
	private TextLayoutHelper()
	{
	}

	/// <summary>
	/// returns the height to use to make the text fit.
	/// </summary>
	/// <remarks>The height argument of fitText only refers to the height of the first line.
	/// As a consequence, the "standard" way to call fitText removes lines from the end of
	/// a (presumed to be) multi-line string instead of revising the height estimate of
	/// the whole text. This method attempts to fit the whole text by adjusting the height.
	/// This method also sets vinitialY and hinitialX to 0.f, therefore only works on strings
	/// with a single, top-most alignment.</remarks>
	/// <param name="text">The text to attempt to fit.</param>
	/// <param name="font">The font to use to attempt to fit the text.</param>
	/// <param name="width">The width to attempt to fit the text in.</param>
	/// <param name="wordSpace">The word spacing</param>
	/// <returns>the height to use to make the whole text fit.</returns>
	public static float FitTextHeight(string text, PDFFont font, float width, float wordSpace)
	{
		/* Establish limits */
		int limitStart = text.Length;
		float heightInitialEstimate = (font.Metrics.Ascent - font.Metrics.Descent) / 1000.0f * font.Size;
		heightInitialEstimate += (heightInitialEstimate / 10.0f);
		int maxIterations = 500;
		int i = 0;
		int iLastFitStart = 0;
		float height = heightInitialEstimate;
		do
		{
			int fitStart = PDFTextBox.FitText(text, font, width, height, wordSpace, 0.0f, true);
			if(fitStart >= limitStart)
			{
				break;
			}

			if(fitStart == iLastFitStart)
			{
				/* Increment iteration count if 2 iterations of the loop are returning
				 * the same fitStart value in succesion */
				if(++i > maxIterations)
				{
					break;
				}
			}
			else
			{
				i = 0;
				iLastFitStart = fitStart;
			}
			
			height += (heightInitialEstimate + wordSpace);
		} while(true);	/* Using while loop without increment statement will generate warning */

		return height;
	}
}
