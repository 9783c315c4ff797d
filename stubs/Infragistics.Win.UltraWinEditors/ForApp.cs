// Stands in for the control suite's editors (Infragistics.Win.UltraWinEditors): the namespace that
// the application's views name in using lines.
namespace Infragistics.Win.UltraWinEditors
{
	// Keeps the namespace in the stand-in assembly until its types come in.
	internal partial class NamespaceMarkerForApp
	{
	}
}
