// Stand-in for the Actipro tab strip (ActiproSoftware.UIStudio.TabStrip): the editor forms' tab
// strip, a Windows Forms tab control.
using System.Windows.Forms;

namespace ActiproSoftware.UIStudio.TabStrip
{
	public partial class TabStrip : TabControl
	{
	}
}
