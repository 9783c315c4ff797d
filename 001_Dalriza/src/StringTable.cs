/// <summary>
/// Stands in for the program's table of hidden strings, which the first commit calls but does not hold: each call
/// returns its text unchanged (the program's own StringDecoder is 004's and out of this part's reach); the named
/// entries are keys that stand for their own text.
/// </summary>
public static class StringTable
{
	public const string StoreReader_BadColorType = "StoreReader_BadColorType";
	public const string StoreReader_BadTypeCode = "StoreReader_BadTypeCode";
	public const string StoreReader_ExistingObjetNonNull = "StoreReader_ExistingObjetNonNull";
	public const string StoreReader_InvalidEnumValue = "StoreReader_InvalidEnumValue";
	public const string StoreReader_InvalidPrimitiveValueType = "StoreReader_InvalidPrimitiveValueType";
	public const string StoreReader_NoArrayWithExistingObject = "StoreReader_NoArrayWithExistingObject";
	public const string StoreReader_NoNullReferenceWithExistingObject = "StoreReader_NoNullReferenceWithExistingObject";
	public const string StoreReader_NoReferenceWithExistingObject = "StoreReader_NoReferenceWithExistingObject";
	public const string StoreReader_NoStringWithExistingObject = "StoreReader_NoStringWithExistingObject";
	public const string StoreReader_NoValueTypeWithExistingObject = "StoreReader_NoValueTypeWithExistingObject";
	public const string StoreReader_NoValueTypeWithoutExistingObject = "StoreReader_NoValueTypeWithoutExistingObject";
	public const string StoreReader_RefereneceNotUnknown = "StoreReader_RefereneceNotUnknown";
	public const string StoreWriter_NotInt16 = "StoreWriter_NotInt16";
	public const string NORMAL_DATABASE_COLUMN_ORDINAL = "NORMAL_DATABASE_COLUMN_ORDINAL";

	/// <summary>Returns the text unchanged.</summary>
	public static string GetString(string text)
	{
		return text;
	}

	/// <summary>Returns the text unchanged.</summary>
	public static string Get(string text)
	{
		return text;
	}

	/// <summary>Returns the text unchanged.</summary>
	public static string a(string text)
	{
		return text;
	}
}
