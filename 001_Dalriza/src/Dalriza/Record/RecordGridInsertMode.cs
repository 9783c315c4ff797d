namespace Dalriza.Record 
{
	/// <summary>
	/// Describes where a new record will be inserted in relation to existing records.
	/// </summary>
	public enum RecordGridInsertMode 
	{
		/// <summary>
		/// The new record will be inserted after the last root record in the record's context.
		/// </summary>
		InsertAtEnd = 0,
		
		/// <summary>
		/// The new record will be inserted before the destination sibling record.
		/// </summary>
		InsertBefore = 1,
		
		/// <summary>
		/// The new record will be inserted after the destination sibling record.
		/// </summary>
		InsertAfter = 2,
		
		/// <summary>
		/// The new record will be inserted as a child of the destination record.
		/// </summary>
		InsertAsChild = 3,
	}
}
