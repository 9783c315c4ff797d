namespace Dalriza.Controller 
{
	/// <summary>
	/// Describes the triggering event for entering an item's edit mode.
	/// </summary>
	public enum EnterEditModeReason 
	{
		
		/// <summary>
		/// The edit mode was triggered by a mouse down.
		/// </summary>
		Mouse		= 0,
		
		/// <summary>
		/// The edit mode was triggered by a key down.
		/// </summary>
		Keyboard	= 1,

		/// <summary>
		/// The edit mode was triggered by an unknown event.
		/// </summary>
		Other		= 2,
	}
}
