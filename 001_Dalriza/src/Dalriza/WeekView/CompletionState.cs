namespace Dalriza.WeekView
{
	/// <summary>
	/// Describes the status of what's planned
	/// </summary>
	public enum CompletionState
	{
		/// <summary>
		/// The item is not one this applies to
		/// </summary>
		Unspecified,
		/// <summary>
		/// The item is complete
		/// </summary>
		Completed,
		/// <summary>
		/// The item is not complete
		/// </summary>
		NotCompleted
	}
}
