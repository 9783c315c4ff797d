namespace Dalriza.Controller 
{
	/// <summary>
	/// Describes what just happened with the mouse.
	/// </summary>
	public enum MouseAction 
	{
		
		/// <summary>
		/// The mouse button is down.
		/// </summary>
		Down	= 0,
		
		/// <summary>
		/// The mouse is moving.
		/// </summary>
		Move	= 1,
		
		/// <summary>
		/// The mouse button is up.
		/// </summary>
		Up		= 2,
		
		/// <summary>
		/// The mouse wheel is moving.
		/// </summary>
		Wheel	= 3,
		
		/// <summary>
		/// The mouse double clicked on an item.  Internal use only.
		/// </summary>
		DoubleClick = 4,
		
		/// <summary>
		/// The mouse left the target area.
		/// </summary>
		Leave	= 5,
	}
}
