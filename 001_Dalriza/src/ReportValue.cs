/// <summary>
/// A report variable that holds formatted (rich) text: a report field naming it takes the text with its formatting.
/// </summary>
public class ReportValue
{
	private string text;

	public ReportValue(string text)
	{
		this.text = text;
	}

	/// <summary>The rich text.</summary>
	public string Text
	{
		get { return text; }
	}

	public override string ToString()
	{
		return text;
	}
}
