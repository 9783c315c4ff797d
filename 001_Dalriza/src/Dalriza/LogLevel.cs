namespace Dalriza
{
	/// <summary>
	/// Describes how important a trace entry is.
	/// </summary>
	public enum LogLevel
	{
		/// <summary>
		/// Detail only.
		/// </summary>
		Low		= 0,

		/// <summary>
		/// Usual entries.
		/// </summary>
		Med		= 1,

		/// <summary>
		/// Entries that must be seen.
		/// </summary>
		High	= 2,
	}
}
