using TXTextControl;

public class SelectionFormatter
{
	private SelectionFormatter()
	{
	}

	/// <summary>Make a copy of the input selection.</summary>
	public static object Snapshot(TXTextControl.Selection selIn)
	{
		TXTextControl.Selection selClone = new TXTextControl.Selection();

		// Do this first, the others may depend upon it always behaving one way (as in Baseline)
		selClone.FormattingStyle = selIn.FormattingStyle;
		selClone.ListFormat = selIn.ListFormat;
		selClone.ParagraphFormat = selIn.ParagraphFormat;
		selClone.Baseline = selIn.Baseline;
		selClone.Bold = selIn.Bold;
		selClone.FontName = selIn.FontName;
		selClone.FontSize = selIn.FontSize;
		selClone.ForeColor = selIn.ForeColor;
		selClone.Italic = selIn.Italic;
		selClone.Strikeout = selIn.Strikeout;
		selClone.TextBackColor = selIn.TextBackColor;
		selClone.Underline = selIn.Underline;
		return selClone;
	}

	/// <summary>Apply a stored copy to the output selection.</summary>
	public static void ApplyFormatting(Selection selOut, object obj)
	{
		Selection selIn = (Selection)obj;
		// Do this first, the others may depend upon it always behaving one way (as in Baseline)
		selOut.FormattingStyle = selIn.FormattingStyle;
		selOut.ListFormat = selIn.ListFormat;
		selOut.ParagraphFormat = selIn.ParagraphFormat;
		selOut.Baseline = selIn.Baseline;
		selOut.Bold = selIn.Bold;
		selOut.FontName = selIn.FontName;
		selOut.FontSize = selIn.FontSize;
		selOut.ForeColor = selIn.ForeColor;
		selOut.Italic = selIn.Italic;
		selOut.Strikeout = selIn.Strikeout;
		selOut.TextBackColor = selIn.TextBackColor;
		selOut.Underline = selIn.Underline;
	}
}
