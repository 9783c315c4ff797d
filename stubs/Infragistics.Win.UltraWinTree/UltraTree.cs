// Stands in for the control suite's tree control (Infragistics.Win.UltraWinTree): a Windows Forms tree view with the
// keyed nodes, events and settings the program calls.
using System;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinTree
{
	public partial class UltraTreeNode : TreeNode
	{
		public UltraTreeNode()
		{
		}

		public UltraTreeNode(string key, string text) : base(text)
		{
			Name = key;
		}

		public string Key
		{
			get { return Name; }
			set { Name = value; }
		}
	}

	public partial class UltraTree : TreeView
	{
		public UltraTree()
		{
		}
	}
}
