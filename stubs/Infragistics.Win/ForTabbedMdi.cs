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
	/// <summary>Border styles of the suite's elements.</summary>
	public enum UIElementBorderStyle
	{
		Default = 0,
		None,
		Solid,
		Inset,
		Raised,
		InsetSoft,
		RaisedSoft,
		Dotted,
		Dashed,
		Etched,
		Rounded1,
		Rounded4,
		TwoColor,
		WindowsVista,
	}

	/// <summary>A boolean that can be left to its default.</summary>
	public enum DefaultableBoolean
	{
		Default = 0,
		True = 1,
		False = 2,
	}

	/// <summary>How the suite's controls blend images.</summary>
	public enum AlphaBlendMode
	{
		Optimized = 0,
		Standard = 1,
		Disabled = 2,
	}

	/// <summary>Appearance of an element (plain stand-in).</summary>
	[Serializable]
	public partial class Appearance
	{
	}

	/// <summary>Holds an appearance of a component (plain stand-in).</summary>
	[Serializable]
	public partial class AppearanceHolder
	{
		private Appearance appearance;

		public event SubObjectPropChangeEventHandler SubObjectPropChanged;

		/// <summary>Takes over the appearance that another holder carries.</summary>
		public void InitializeFrom( AppearanceHolder source )
		{
			this.appearance = null != source ? source.appearance : null;

			if ( null != this.SubObjectPropChanged )
				this.SubObjectPropChanged( new PropChangeInfo( this, "Appearance", null ) );
		}
	}

	/// <summary>The named appearances of a component (plain stand-in).</summary>
	[Serializable]
	public partial class AppearancesCollection : System.Collections.CollectionBase
	{
		[NonSerialized]
		private IComponent component;

		public event SubObjectPropChangeEventHandler SubObjectPropChanged;

		/// <summary>Ties a deserialized collection to its component.</summary>
		public void Initialize( IComponent component )
		{
			this.component = component;
		}
	}

	/// <summary>Drawing element of a control (plain stand-in: the controls of 002 draw themselves).</summary>
	public abstract partial class UIElement
	{
		/// <summary>The control the element is drawn on.</summary>
		public virtual Control Control { get { return null; } }

		/// <summary>True while the element draws.</summary>
		public virtual bool IsDrawing { get { return false; } }

		/// <summary>Marks the child elements for rebuilding; invalidates the control when asked.</summary>
		public virtual void DirtyChildElements( bool invalidate )
		{
			if ( invalidate )
				this.Invalidate( false );
		}

		/// <summary>Repaints the element's control.</summary>
		public virtual void Invalidate( bool invalidateChildren )
		{
			Control control = this.Control;
			if ( null != control && !control.IsDisposed )
				control.Invalidate( invalidateChildren );
		}
	}

	/// <summary>The main element of a control: the whole control.</summary>
	public partial class ControlUIElementBase : UIElement
	{
		private Control control;

		public ControlUIElementBase( Control control )
		{
			this.control = control;
		}

		public override Control Control { get { return this.control; } }
	}

	/// <summary>A control that is drawn through a main UI element.</summary>
	public partial interface IUltraControlElement
	{
		UIElement MainUIElement { get; }
	}

	/// <summary>Drawing helpers.</summary>
	public static partial class DrawUtility
	{
		/// <summary>Width of each side of a border drawn in the given style on the given sides.</summary>
		public static Padding CalculateBorderWidths( UIElementBorderStyle borderStyle, Border3DSide sides, UIElement element )
		{
			int width;
			switch ( borderStyle )
			{
				case UIElementBorderStyle.None:
				case UIElementBorderStyle.Default:
					width = 0;
					break;
				case UIElementBorderStyle.Inset:
				case UIElementBorderStyle.Raised:
				case UIElementBorderStyle.Etched:
					width = 2;
					break;
				default:
					width = 1;
					break;
			}

			return new Padding(
				0 != ( sides & Border3DSide.Left ) ? width : 0,
				0 != ( sides & Border3DSide.Top ) ? width : 0,
				0 != ( sides & Border3DSide.Right ) ? width : 0,
				0 != ( sides & Border3DSide.Bottom ) ? width : 0 );
		}
	}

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
