public struct DelimitedSegment
{
	private string _mEntryText;
	private string[] _mEntryCollection;

	/// <summary>Constructs an entry with its value and parts</summary>
	/// <param name="sEntry">The value of the entry.</param>
	/// <param name="sValues">The parts belonging to the entry.</param>
	public DelimitedSegment(string sEntry, string[] sValues)
	{
		this._mEntryText = sEntry;
		this._mEntryCollection = sValues;
	}

	/// <summary>Gets the value of the entry</summary>
	public string GetValue()
	{
		return this._mEntryText;
	}

	/// <summary>Sets the value of the entry</summary>
	public void SetValue(string sValue)
	{
		this._mEntryText = sValue;
	}

	/// <summary>Gets the parts of the entry</summary>
	public string[] GetParts()
	{
		return this._mEntryCollection;
	}

	/// <summary>Sets the parts of the entry</summary>
	public void SetParts(string[] sValues)
	{
		this._mEntryCollection = sValues;
	}

	public static string Unescape(string sSource)
	{
		string result = sSource.Replace(StringTable.a("xx"), StringTable.a("x"));

		if (result.StartsWith(StringTable.a("x"))) result = result.Remove(0,1);
		if (result.EndsWith(StringTable.a("x"))) result = result.Remove(result.Length - 1, 1);
		
		return result;
	}
}
