using System;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinTabbedMdi
{
	/// <summary>
	/// Lays the tab groups of a manager out in its MDI client area: each group gets its extent along the
	/// direction of its collection and the full size across it; a group followed by another ends in a splitter;
	/// a group that shows tabs has its tab strip at the top and its forms below it. Rectangles are in the MDI
	/// client's coordinates and are worked out again after DirtyAllTabGroups.
	/// </summary>
	internal class MdiTabGroupManager
	{
		private UltraTabbedMdiManager manager;
		private Hashtable tabAreaRects = new Hashtable();
		private Hashtable formRects = new Hashtable();
		private Hashtable splitterRects = new Hashtable();
		private bool dirty = true;

		internal MdiTabGroupManager( UltraTabbedMdiManager manager )
		{
			this.manager = manager;
		}

		/// <summary>True when the group has a splitter at its trailing edge: it is not the last of its collection.</summary>
		internal bool NeedsSplitter( MdiTabGroup tabGroup )
		{
			MdiTabGroupsCollection parentCollection = null != tabGroup ? tabGroup.ParentCollection : null;
			if ( null == parentCollection )
				return false;

			int index = parentCollection.IndexOf( tabGroup );
			return index >= 0 && index < parentCollection.Count - 1;
		}

		/// <summary>Forgets the layout; the next question works it out again.</summary>
		internal void DirtyAllTabGroups()
		{
			this.dirty = true;

			foreach ( MdiTabGroup tabGroup in this.manager.TabGroups.GetNestedTabGroups( false ) )
				tabGroup.DirtyTabManager( MdiTabGroup.TabManagerChangeType.AllMetrics );
		}

		/// <summary>Drops what it keeps of groups that are no longer the manager's.</summary>
		internal void RemoveUnusedTabGroups()
		{
			this.dirty = true;
			this.tabAreaRects.Clear();
			this.formRects.Clear();
			this.splitterRects.Clear();
		}

		/// <summary>Where the forms of a group go.</summary>
		internal Rectangle GetFormPosition( MdiTabGroup tabGroup )
		{
			this.VerifyLayout();
			object rect = this.formRects[ tabGroup ];
			return null != rect ? (Rectangle)rect : Rectangle.Empty;
		}

		/// <summary>Where the tab strip of a group goes.</summary>
		internal Rectangle GetTabAreaRectangle( MdiTabGroup tabGroup )
		{
			this.VerifyLayout();
			object rect = this.tabAreaRects[ tabGroup ];
			return null != rect ? (Rectangle)rect : Rectangle.Empty;
		}

		/// <summary>Where the splitter of a group goes; empty when it has none.</summary>
		internal Rectangle GetSplitterControlRectangle( MdiTabGroup tabGroup )
		{
			this.VerifyLayout();
			object rect = this.splitterRects[ tabGroup ];
			return null != rect ? (Rectangle)rect : Rectangle.Empty;
		}

		/// <summary>Works the layout out for the MDI client area as it is now.</summary>
		internal void CalculateLayout()
		{
			this.dirty = false;
			this.tabAreaRects.Clear();
			this.formRects.Clear();
			this.splitterRects.Clear();

			Rectangle clientRect = new Rectangle( Point.Empty, this.manager.MdiClientSize );
			this.CalculateLayout( this.manager.TabGroups, clientRect, this.manager.Orientation );
		}

		private void VerifyLayout()
		{
			if ( this.dirty )
				this.CalculateLayout();
		}

		private void CalculateLayout( MdiTabGroupsCollection tabGroups, Rectangle rect, Orientation orientation )
		{
			bool sideBySide = orientation == Orientation.Vertical;
			int position = sideBySide ? rect.Left : rect.Top;
			int end = sideBySide ? rect.Right : rect.Bottom;
			int splitterWidth = this.manager.SplitterWidth;

			for ( int i = 0; i < tabGroups.Count; i++ )
			{
				MdiTabGroup tabGroup = tabGroups[i];

				// The last group takes what is left, so the groups always fill the area.
				int extent = i == tabGroups.Count - 1 ? end - position : Math.Max( 0, Math.Min( tabGroup.Extent, end - position ) );

				Rectangle groupRect = sideBySide
					? new Rectangle( position, rect.Top, extent, rect.Height )
					: new Rectangle( rect.Left, position, rect.Width, extent );

				if ( this.NeedsSplitter( tabGroup ) )
				{
					int width = Math.Min( splitterWidth, extent );
					Rectangle splitterRect = sideBySide
						? new Rectangle( groupRect.Right - width, groupRect.Top, width, groupRect.Height )
						: new Rectangle( groupRect.Left, groupRect.Bottom - width, groupRect.Width, width );

					this.splitterRects[ tabGroup ] = splitterRect;

					if ( sideBySide )
						groupRect.Width -= width;
					else
						groupRect.Height -= width;
				}

				if ( tabGroup.HasTabGroups )
				{
					this.CalculateLayout( tabGroup.TabGroups, groupRect, sideBySide ? Orientation.Horizontal : Orientation.Vertical );
				}
				else
				{
					int tabAreaHeight = Math.Min( this.manager.GetTabAreaHeight( tabGroup ), groupRect.Height );
					this.tabAreaRects[ tabGroup ] = new Rectangle( groupRect.Left, groupRect.Top, groupRect.Width, tabAreaHeight );
					this.formRects[ tabGroup ] = new Rectangle( groupRect.Left, groupRect.Top + tabAreaHeight, groupRect.Width, groupRect.Height - tabAreaHeight );
				}

				position += extent;
			}
		}
	}

	/// <summary>
	/// Watches the MDI client of the manager's form: children coming and going, size changes, and the
	/// client's painting, where it draws the border the manager asks for.
	/// </summary>
	internal class MdiClientSubclasser
	{
		private UltraTabbedMdiManager manager;
		private MdiClient mdiClient;

		internal MdiClientSubclasser( UltraTabbedMdiManager manager, MdiClient mdiClient )
		{
			this.manager = manager;
			this.mdiClient = mdiClient;

			mdiClient.ControlAdded += new ControlEventHandler( this.OnControlAdded );
			mdiClient.ControlRemoved += new ControlEventHandler( this.OnControlRemoved );
			mdiClient.Resize += new EventHandler( this.OnResize );
			mdiClient.Paint += new PaintEventHandler( this.OnPaint );
		}

		internal void Release()
		{
			this.mdiClient.ControlAdded -= new ControlEventHandler( this.OnControlAdded );
			this.mdiClient.ControlRemoved -= new ControlEventHandler( this.OnControlRemoved );
			this.mdiClient.Resize -= new EventHandler( this.OnResize );
			this.mdiClient.Paint -= new PaintEventHandler( this.OnPaint );
		}

		/// <summary>The manager's border style changed.</summary>
		internal void VerifyBorderStyle()
		{
			this.mdiClient.Invalidate();
		}

		/// <summary>The manager's border color changed.</summary>
		internal void BorderColorChanged()
		{
			this.mdiClient.Invalidate();
		}

		private void OnControlAdded( object sender, ControlEventArgs e )
		{
			Form form = e.Control as Form;
			if ( null == form )
				return;

			this.manager.MdiClientCreateNotification();
			this.manager.OnMdiChildAdded( form );
		}

		private void OnControlRemoved( object sender, ControlEventArgs e )
		{
			Form form = e.Control as Form;
			if ( null != form )
				this.manager.OnMdiChildRemoved( form );
		}

		private void OnResize( object sender, EventArgs e )
		{
			this.manager.OnMdiClientResized();
		}

		private void OnPaint( object sender, PaintEventArgs e )
		{
			if ( this.manager.BorderStyle != MdiClientBorderStyle.Solid || !this.manager.Enabled )
				return;

			Color color = this.manager.BorderColor.IsEmpty ? SystemColors.ControlDark : this.manager.BorderColor;
			Rectangle rect = this.mdiClient.ClientRectangle;
			using ( Pen pen = new Pen( color ) )
				e.Graphics.DrawRectangle( pen, rect.X, rect.Y, rect.Width - 1, rect.Height - 1 );
		}
	}
}
