using System;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;
using Infragistics.Win;

namespace Infragistics.Win.UltraWinTabbedMdi
{
	/// <summary>
	/// The bar at the trailing edge of a tab group. Dragging it moves the edge: when the mouse is let go the
	/// bar reports how far it was dragged.
	/// </summary>
	internal class SplitterBarControl : Control, IUltraControlElement
	{
		/// <summary>Lets the manager give the bar its border color.</summary>
		internal delegate void ResolveAppearanceHandler( SplitterBarControl splitter, ref Color borderColor );

		private UIElementBorderStyle borderStyle = UIElementBorderStyle.None;
		private Orientation orientation = Orientation.Vertical;
		private ResolveAppearanceHandler resolveAppearanceCallback;
		private ArrayList intersections = new ArrayList();
		private UIElement mainUIElement;
		private Point dragStart;
		private bool dragging;

		/// <summary>Raised when a drag of the bar ends; the argument is the distance it was dragged.</summary>
		internal event EventHandler<SplitterDraggedEventArgs> SplitterDragged;

		internal SplitterBarControl()
		{
			this.SetStyle( ControlStyles.AllPaintingInWmPaint | ControlStyles.ResizeRedraw | ControlStyles.UserPaint, true );
			this.SetStyle( ControlStyles.Selectable, false );
			this.Cursor = Cursors.VSplit;
		}

		UIElement IUltraControlElement.MainUIElement
		{
			get
			{
				if ( null == this.mainUIElement )
					this.mainUIElement = new ControlUIElementBase( this );

				return this.mainUIElement;
			}
		}

		internal UIElementBorderStyle BorderStyle
		{
			get { return this.borderStyle; }
			set
			{
				this.borderStyle = value;
				this.Invalidate();
			}
		}

		/// <summary>Vertical: a bar between groups side by side, dragged left and right.</summary>
		internal Orientation Orientation
		{
			get { return this.orientation; }
			set
			{
				this.orientation = value;
				this.Cursor = value == Orientation.Vertical ? Cursors.VSplit : Cursors.HSplit;
				this.Invalidate();
			}
		}

		internal ResolveAppearanceHandler ResolveAppearanceCallback
		{
			get { return this.resolveAppearanceCallback; }
			set
			{
				this.resolveAppearanceCallback = value;
				this.Invalidate();
			}
		}

		/// <summary>Adds the area (in the MDI client's coordinates) where a crossing splitter meets this one.</summary>
		internal void AddIntersection( Rectangle rect )
		{
			this.intersections.Add( rect );
			this.Invalidate();
		}

		internal void RemoveIntersections()
		{
			if ( this.intersections.Count == 0 )
				return;

			this.intersections.Clear();
			this.Invalidate();
		}

		protected override void OnMouseDown( MouseEventArgs e )
		{
			base.OnMouseDown( e );

			if ( e.Button == MouseButtons.Left && this.Enabled )
			{
				this.dragging = true;
				this.dragStart = this.PointToScreen( new Point( e.X, e.Y ) );
				this.Capture = true;
			}
		}

		protected override void OnMouseUp( MouseEventArgs e )
		{
			base.OnMouseUp( e );

			if ( !this.dragging )
				return;

			this.dragging = false;
			this.Capture = false;

			Point end = this.PointToScreen( new Point( e.X, e.Y ) );
			int delta = this.orientation == Orientation.Vertical ? end.X - this.dragStart.X : end.Y - this.dragStart.Y;

			if ( 0 != delta && null != this.SplitterDragged )
				this.SplitterDragged( this, new SplitterDraggedEventArgs( delta ) );
		}

		protected override void OnPaint( PaintEventArgs e )
		{
			base.OnPaint( e );

			Color borderColor = SystemColors.ControlDark;
			if ( null != this.resolveAppearanceCallback )
				this.resolveAppearanceCallback( this, ref borderColor );

			int width = DrawUtility.CalculateBorderWidths( this.borderStyle, Border3DSide.All, null ).Left;
			if ( width <= 0 )
				return;

			using ( Pen pen = new Pen( borderColor, width ) )
			{
				if ( this.orientation == Orientation.Vertical )
				{
					e.Graphics.DrawLine( pen, 0, 0, 0, this.Height );
					e.Graphics.DrawLine( pen, this.Width - width, 0, this.Width - width, this.Height );
				}
				else
				{
					e.Graphics.DrawLine( pen, 0, 0, this.Width, 0 );
					e.Graphics.DrawLine( pen, 0, this.Height - width, this.Width, this.Height - width );
				}
			}
		}
	}

	/// <summary>How far a splitter bar was dragged.</summary>
	internal class SplitterDraggedEventArgs : EventArgs
	{
		private int delta;

		internal SplitterDraggedEventArgs( int delta )
		{
			this.delta = delta;
		}

		internal int Delta { get { return this.delta; } }
	}
}
