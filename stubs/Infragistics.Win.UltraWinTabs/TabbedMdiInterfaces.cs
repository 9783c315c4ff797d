// Stands in for the control suite's tab library (Infragistics.Win.UltraWinTabs): the interfaces that the
// tabbed MDI manager (002) implements. Owned by the mdi worktree.
using System;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinTabs
{
	/// <summary>A component that shows the MDI children of a form as tabs.</summary>
	public partial interface ITabbedMdiManager
	{
		bool Enabled { get; set; }

		Form MdiParent { get; }
	}

	/// <summary>An item shown as a tab.</summary>
	public partial interface ITabItem
	{
		/// <summary>Whether the tab shows.</summary>
		bool Visible { get; }
	}
}
