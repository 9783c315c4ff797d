// Stand-in for the control suite's tab control (Infragistics.Win.UltraWinTabControl): the files
// name the namespace; a tab control is a Windows Forms tab control.
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinTabControl
{
	public partial class UltraTabControl : TabControl
	{
	}
}
