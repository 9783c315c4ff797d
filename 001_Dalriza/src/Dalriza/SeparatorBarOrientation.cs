namespace Dalriza
{
	/// <summary>
	/// Describes which way a separator bar runs.
	/// </summary>
	public enum SeparatorBarOrientation
	{
		/// <summary>
		/// A line along the top.
		/// </summary>
		Horizontal	= 0,

		/// <summary>
		/// A line down the left side.
		/// </summary>
		Vertical	= 1,
	}
}
