// Stand-in for the control suite's status bar (Infragistics.Win.UltraWinStatusBar): a status strip
// at the bottom of its form that shows one text.
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinStatusBar
{
	public partial class UltraStatusBar : StatusBar
	{
		public UltraStatusBar()
		{
			Dock = DockStyle.Bottom;
		}
	}
}
