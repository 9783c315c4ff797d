// Stands in for the control suite's toolbar events (Infragistics.Win.UltraWinToolbars): their arguments and handlers.
using System;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinToolbars
{
	public partial class ToolEventArgs : EventArgs
	{
		private readonly ToolBase tool;

		public ToolEventArgs(ToolBase tool)
		{
			this.tool = tool;
		}

		public ToolBase Tool
		{
			get { return tool; }
		}
	}

	public partial class ToolClickEventArgs : ToolEventArgs
	{
		private readonly ListToolItem listToolItem;

		public ToolClickEventArgs(ToolBase tool, ListToolItem listToolItem) : base(tool)
		{
			this.listToolItem = listToolItem;
		}

		public ListToolItem ListToolItem
		{
			get { return listToolItem; }
		}
	}

	public partial class ToolDropdownEventArgs : ToolEventArgs
	{
		public ToolDropdownEventArgs(ToolBase tool) : base(tool)
		{
		}
	}

	public partial class CancelableToolEventArgs : ToolEventArgs
	{
		public CancelableToolEventArgs(ToolBase tool) : base(tool)
		{
		}

		public bool Cancel { get; set; }
	}

	public partial class BeforeToolDropdownEventArgs : CancelableToolEventArgs
	{
		public BeforeToolDropdownEventArgs(ToolBase tool) : base(tool)
		{
		}
	}

	public partial class ToolKeyEventArgs : KeyEventArgs
	{
		private readonly ToolBase tool;

		public ToolKeyEventArgs(ToolBase tool, Keys keyData) : base(keyData)
		{
			this.tool = tool;
		}

		public ToolBase Tool
		{
			get { return tool; }
		}
	}

	public partial class ToolKeyPressEventArgs : KeyPressEventArgs
	{
		private readonly ToolBase tool;

		public ToolKeyPressEventArgs(ToolBase tool, char keyChar) : base(keyChar)
		{
			this.tool = tool;
		}

		public ToolBase Tool
		{
			get { return tool; }
		}
	}

	public partial class BeforeDisplayCustomizeDialogEventArgs : EventArgs
	{
		private readonly Form customizerForm;

		public BeforeDisplayCustomizeDialogEventArgs(Form customizerForm)
		{
			this.customizerForm = customizerForm;
		}

		public Form CustomizerForm
		{
			get { return customizerForm; }
		}

		public bool Cancel { get; set; }
	}

	public delegate void ToolEventHandler(object sender, ToolEventArgs e);
	public delegate void ToolClickEventHandler(object sender, ToolClickEventArgs e);
	public delegate void ToolDropdownEventHandler(object sender, ToolDropdownEventArgs e);
	public delegate void CancelableToolEventHandler(object sender, CancelableToolEventArgs e);
	public delegate void BeforeToolDropdownEventHandler(object sender, BeforeToolDropdownEventArgs e);
	public delegate void BeforeDisplayCustomizeDialogEventHandler(object sender, BeforeDisplayCustomizeDialogEventArgs e);
	public delegate void ToolKeyEventHandler(object sender, ToolKeyEventArgs e);
	public delegate void ToolKeyPressEventHandler(object sender, ToolKeyPressEventArgs e);
}
