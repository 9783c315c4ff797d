// Stand-in for the control suite's docking library (Infragistics.Win.UltraWinDock): the docking
// area contracts the grid's drag indicator window implements (only what the grid names).
namespace Infragistics.Win.UltraWinDock
{
	public enum DockingAreaPosition { Left = 0, Right, Top, Bottom, Center, Float }

	public partial interface IDockingArea
	{
		int PriorityLevel { get; }
	}

	public partial interface IDockingAreaEx
	{
		DockingAreaPosition Position { get; }
	}
}
