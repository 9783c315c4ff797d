// Stands in for the control suite's scroll bar (Infragistics.Win.UltraWinScrollBar): the scroll bar
// type that the application's IScrollable views take.
namespace Infragistics.Win.UltraWinScrollBar
{
	public partial class UltraScrollBar
	{
	}
}
