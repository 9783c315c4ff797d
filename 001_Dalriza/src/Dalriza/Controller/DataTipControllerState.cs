namespace Dalriza.Controller 
{
	/// <summary>
	/// Describes the state of the data tip controller.
	/// </summary>
	public enum DataTipControllerState 
	{

		/// <summary>
		/// The controller is in the ready state.
		/// </summary>
		Ready = 0,

		/// <summary>
		/// Values are explicit and consecutive from Ready; keep existing numbers when adding
		/// states.
		/// </summary>
		PotentialHover = 1,

		DisplayingDataTip = 2,

		Popped = 3,

		ReshowAllowed = 4,

		PotentialReshow = 5,

	}
}
