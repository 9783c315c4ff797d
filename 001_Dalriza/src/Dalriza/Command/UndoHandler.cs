namespace Dalriza.Command
{
	/// <summary>
	/// Undoes a step; returns whether it did.
	/// </summary>
	public delegate bool UndoHandler();

	/// <summary>
	/// Redoes a step; returns whether it did.
	/// </summary>
	public delegate bool RedoHandler();
}
