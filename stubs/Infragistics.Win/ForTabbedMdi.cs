// Stands in for the control suite's Windows Forms base (Infragistics.Win and Infragistics.Win.IGControls):
// only the members that the tabbed MDI manager (002) calls. The grid worktree owns Infragistics.Win; these
// parts are partial so that they merge. Drawing bases (UIElement, appearances) are plain stand-ins.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using Infragistics.Shared;

namespace Infragistics.Win
{
	/// <summary>Calls into the window system.</summary>
	public static partial class NativeWindowMethods
	{
		private const int WM_SETREDRAW = 0x000B;

		[DllImport( "user32.dll" )]
		private static extern IntPtr SendMessage( IntPtr hWnd, int msg, IntPtr wParam, IntPtr lParam );

		/// <summary>
		/// Turns painting of a control on or off (WM_SETREDRAW on Windows; elsewhere the control keeps painting),
		/// and invalidates it when asked.
		/// </summary>
		public static void SetRedraw( Control control, bool redrawOn, bool invalidate )
		{
			if ( null == control || !control.IsHandleCreated )
				return;

			if ( Environment.OSVersion.Platform == PlatformID.Win32NT )
				SendMessage( control.Handle, WM_SETREDRAW, redrawOn ? (IntPtr)1 : IntPtr.Zero, IntPtr.Zero );

			if ( redrawOn && invalidate )
				control.Invalidate( true );
		}
	}

	/// <summary>Moves the focus away from a control and back, so that it takes it again.</summary>
	public partial class FocusHelper : IDisposable
	{
		private Control focusTarget;

		public void ToggleFocus( Control control )
		{
			this.focusTarget = control;

			Control parent = control.Parent;
			if ( null != parent && parent.CanFocus )
				parent.Focus();

			if ( control.CanFocus )
				control.Focus();
		}

		public void Dispose()
		{
			this.focusTarget = null;
		}
	}
}

namespace Infragistics.Win.IGControls
{
	/// <summary>A menu item that can carry an image.</summary>
	public partial class IGMenuItem : MenuItem
	{
		private Image image;

		public IGMenuItem( string text ) : base( text )
		{
		}

		public IGMenuItem( string text, EventHandler onClick ) : base( text, onClick )
		{
		}

		/// <summary>The image shown beside the item's text.</summary>
		public Image Image
		{
			get { return this.image; }
			set { this.image = value; }
		}
	}
}
