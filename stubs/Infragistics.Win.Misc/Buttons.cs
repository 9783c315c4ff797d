// Stands in for the control suite's buttons and popup container (Infragistics.Win.Misc): Windows Forms buttons; the
// drop-down button shows its popup control (through an UltraPopupControlContainer) below itself when pressed.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Infragistics.Win.Misc
{
	public partial class UltraButtonBase : Button
	{
		private Infragistics.Win.Appearance appearance = new Infragistics.Win.Appearance();

		public UltraButtonBase()
		{
		}

		public Infragistics.Win.Appearance Appearance
		{
			get { return appearance; }
			set { appearance = value; }
		}

		public bool WrapText { get; set; } = true;

		/// <summary>The size the text needs, with room for the button's border.</summary>
		public override Size GetPreferredSize(Size proposedSize)
		{
			Size text = TextRenderer.MeasureText(Text ?? string.Empty, Font);
			return new Size(text.Width + Padding.Horizontal + 16, Math.Max(23, text.Height + Padding.Vertical + 8));
		}
	}

	public partial class UltraButton : UltraButtonBase
	{
		public UltraButton()
		{
		}
	}

	public partial class UltraPopupControlContainer : Component
	{
		private ToolStripDropDown dropDown;

		public UltraPopupControlContainer()
		{
		}

		public UltraPopupControlContainer(IContainer container) : this()
		{
			if (container != null)
				container.Add(this);
		}

		/// <summary>The control shown as the popup.</summary>
		public Control PopupControl { get; set; }

		public bool IsDisplayed
		{
			get { return dropDown != null && dropDown.Visible; }
		}

		public event EventHandler Closed;

		/// <summary>Shows the popup control below the given control.</summary>
		public void Show(Control owner)
		{
			if (PopupControl == null)
				return;
			Close();
			dropDown = new ToolStripDropDown();
			ToolStripControlHost host = new ToolStripControlHost(PopupControl);
			host.AutoSize = false;
			host.Size = PopupControl.Size;
			dropDown.Items.Add(host);
			dropDown.Closed += delegate
			{
				if (Closed != null)
					Closed(this, EventArgs.Empty);
			};
			dropDown.Show(owner, new Point(0, owner.Height));
		}

		public void Close()
		{
			if (dropDown != null && dropDown.Visible)
				dropDown.Close();
		}
	}

	public partial class UltraDropDownButton : UltraButtonBase
	{
		public UltraDropDownButton()
		{
		}

		/// <summary>What drops down: an UltraPopupControlContainer (its control) or a ContextMenuStrip.</summary>
		public object PopupItemProvider { get; set; }

		public event CancelEventHandler DroppingDown;
		public event EventHandler ClosedUp;

		public bool IsDroppedDown
		{
			get
			{
				if (PopupItemProvider is UltraPopupControlContainer)
					return ((UltraPopupControlContainer)PopupItemProvider).IsDisplayed;
				if (PopupItemProvider is ContextMenuStrip)
					return ((ContextMenuStrip)PopupItemProvider).Visible;
				return false;
			}
		}

		protected override void OnClick(EventArgs e)
		{
			base.OnClick(e);
			if (IsDroppedDown)
				CloseUp();
			else
				DropDown();
		}

		/// <summary>Drops the popup down unless OnDroppingDown cancels it.</summary>
		public void DropDown()
		{
			CancelEventArgs args = new CancelEventArgs();
			OnDroppingDown(args);
			if (args.Cancel)
				return;
			if (PopupItemProvider is UltraPopupControlContainer)
			{
				UltraPopupControlContainer container = (UltraPopupControlContainer)PopupItemProvider;
				container.Closed -= new EventHandler(PopupClosed);
				container.Closed += new EventHandler(PopupClosed);
				container.Show(this);
			}
			else if (PopupItemProvider is ContextMenuStrip)
			{
				((ContextMenuStrip)PopupItemProvider).Show(this, new Point(0, Height));
			}
		}

		public void CloseUp()
		{
			if (PopupItemProvider is UltraPopupControlContainer)
				((UltraPopupControlContainer)PopupItemProvider).Close();
			else if (PopupItemProvider is ContextMenuStrip)
				((ContextMenuStrip)PopupItemProvider).Close();
		}

		protected virtual void OnDroppingDown(CancelEventArgs e)
		{
			if (DroppingDown != null)
				DroppingDown(this, e);
		}

		protected virtual void OnClosedUp(EventArgs e)
		{
			if (ClosedUp != null)
				ClosedUp(this, e);
		}

		private void PopupClosed(object sender, EventArgs e)
		{
			OnClosedUp(EventArgs.Empty);
		}
	}
}
