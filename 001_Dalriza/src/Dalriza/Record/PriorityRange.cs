namespace Dalriza.Record
{
	/// <summary>
	/// Describes a non-percentage range.
	/// </summary>
	public enum PriorityRange
	{
		/// <summary>
		/// AAA items (Actually just AA and AAA items)
		/// </summary>
		PriorityA	= 0,

		/// <summary>
		/// B items
		/// </summary>
		PriorityB	= 1,

		/// <summary>
		/// C items
		/// </summary>
		PriorityC	= 2,

		/// <summary>
		/// D items
		/// </summary>
		PriorityD	= 3,

		/// <summary>
		/// (Blank) items
		/// </summary>
		Unprioritized	=4,
	}
}
