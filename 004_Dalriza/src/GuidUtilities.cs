/// <summary>
/// Markers the RTF export writes into the text control's text and replaces in the RTF it saves.
/// </summary>
public static class GuidUtilities
{
	/// <summary>The marker a diagram's id follows, where its picture goes.</summary>
	public const string SafeSubstitute = "@@DIAGRAM:";
	public const string ParagraphMark = "\r\n";
	public const string EndParagraph = "\r\n";
	public const string PageBreak = "\f";
	public const string PageBreak2 = "\f";
}
