namespace Dalriza.Record 
{
	/// <summary>
	/// Describes where a record will be dropped relative to a target record.
	/// </summary>
	public enum RecordDropPlacement 
	{
		/// <summary>
		/// Dragging record before the target record.
		/// </summary>
		Before	= 0,

		/// <summary>
		/// Dragging record into the children of the target record.
		/// </summary>
		Child	= 1,

		/// <summary>
		/// Dragging record after the target record.
		/// </summary>
		After	= 2,
	}
}
