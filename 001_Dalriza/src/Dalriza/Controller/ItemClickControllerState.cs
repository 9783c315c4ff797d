namespace Dalriza.Controller 
{
	/// <summary>
	/// Describes the state of the item click controller.
	/// </summary>
	public enum ItemClickControllerState 
	{

		/// <summary>
		/// The controller is in the ready state.
		/// </summary>
		Ready = 0,

		/// <summary>
		/// The controller is waiting for a mouse down and up on the same item.
		/// </summary>
		PotentialClick = 1,

		/// <summary>
		/// The controller has detected a click on an item and is ready to edit the item at some interval.
		/// </summary>
		Clicked = 2,

		/// <summary>
		/// The controller has detected a double-click on an item and is ready to perform the double-click action.
		/// </summary>
		PotentialDoubleClick = 3,

	}
}
