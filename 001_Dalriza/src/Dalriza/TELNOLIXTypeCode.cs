namespace Dalriza
{
	/// <summary>
	/// The kinds of value that TypeCodeConverter turns into text and back.
	/// </summary>
	public enum TELNOLIXTypeCode
	{
		Empty				= 0,
		Boolean				= 1,
		Byte				= 2,
		ByteArray			= 3,
		Char				= 4,
		DateTime			= 5,
		DBNull				= 6,
		Decimal				= 7,
		Double				= 8,
		Guid				= 9,
		Int16				= 10,
		Int32				= 11,
		Int64				= 12,
		SByte				= 13,
		Single				= 14,
		String				= 15,
		TimeSpan			= 16,
		UInt16				= 17,
		UInt32				= 18,
		UInt64				= 19,
		/// <summary>
		/// A model element (IModelElement).
		/// </summary>
		ModelSerializable	= 20,
		/// <summary>
		/// An object the binary store can save: written as base64 of its stored bytes.
		/// </summary>
		Internal			= 21,
	}
}
