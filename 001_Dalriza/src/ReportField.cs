/// <summary>
/// A field of a report template: the marked text between its start and end marker, naming a report variable.
/// </summary>
public class ReportField
{
	/// <summary>Length of the start and of the end marker.</summary>
	public const int MarkerLength = 2;

	private string name;
	private int start;
	private int end;

	protected ReportField(int start, int end)
	{
		this.start = start;
		this.end = end;
	}

	/// <summary>Creates the field found at start..end; index is set to where its name begins.</summary>
	public static ReportField CreateField(string fieldText, ref int index, int start, int end)
	{
		index = MarkerLength;
		return new ReportField(start, end);
	}

	/// <summary>Reads the field's name from its text, from the given index to the end marker.</summary>
	public virtual void Parse(string fieldText, int index)
	{
		int length = fieldText.Length - MarkerLength - index;
		name = length > 0 ? fieldText.Substring(index, length).Trim() : string.Empty;
	}

	/// <summary>The name of the variable the field shows.</summary>
	public string Name
	{
		get { return name; }
	}

	public int GetStart()
	{
		return start;
	}

	public int GetEnd()
	{
		return end;
	}
}
