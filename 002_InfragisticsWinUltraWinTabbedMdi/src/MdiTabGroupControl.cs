using System;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;
using Infragistics.Win;

namespace Infragistics.Win.UltraWinTabbedMdi
{
	/// <summary>
	/// The tab strip of a tab group, shown above the group's form area: one tab for each tab of the group,
	/// starting at the group's FirstDisplayedTab. A click on a tab activates it; a right click opens the
	/// manager's tab context menu.
	/// </summary>
	internal class MdiTabGroupControl : Control, IUltraControlElement
	{
		private const int TabPadding = 8;

		private UltraTabbedMdiManager manager;
		private MdiTabGroup tabGroup;
		private UIElement mainUIElement;

		internal MdiTabGroupControl( UltraTabbedMdiManager manager, MdiTabGroup tabGroup )
		{
			this.manager = manager;
			this.tabGroup = tabGroup;

			this.SetStyle( ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer
				| ControlStyles.ResizeRedraw | ControlStyles.UserPaint, true );
			this.SetStyle( ControlStyles.Selectable, false );
			this.BackColor = SystemColors.Control;
		}

		internal MdiTabGroup TabGroup { get { return this.tabGroup; } }

		UIElement IUltraControlElement.MainUIElement
		{
			get
			{
				if ( null == this.mainUIElement )
					this.mainUIElement = new ControlUIElementBase( this );

				return this.mainUIElement;
			}
		}

		/// <summary>Lets accessibility clients know the tabs changed.</summary>
		internal void AccessibilityNotifyClientsInternal( AccessibleEvents accEvent, int childID )
		{
			this.AccessibilityNotifyClients( accEvent, childID );
		}

		/// <summary>What the tabs show changed: lay them out and paint them again.</summary>
		internal void DirtyTabs( MdiTabGroup.TabManagerChangeType changeType )
		{
			if ( !this.IsDisposed )
				this.Invalidate();
		}

		/// <summary>The tabs the strip shows, each with its rectangle.</summary>
		private ArrayList GetTabRectangles()
		{
			ArrayList result = new ArrayList();
			MdiTabsCollection tabs = this.tabGroup.Tabs;
			if ( tabs.Count == 0 )
				return result;

			int[] widths = new int[ tabs.Count ];
			for ( int i = 0; i < tabs.Count; i++ )
				widths[i] = TextRenderer.MeasureText( tabs[i].Text, this.Font ).Width + 2 * TabPadding;

			int first = null != this.tabGroup.FirstDisplayedTab ? Math.Max( 0, tabs.IndexOf( this.tabGroup.FirstDisplayedTab ) ) : 0;

			// The selected tab always shows: the strip starts at it when it lies before the first shown tab, and
			// starts further on while it lies past the strip's end.
			int selected = null != this.tabGroup.SelectedTab ? tabs.IndexOf( this.tabGroup.SelectedTab ) : -1;
			if ( selected >= 0 )
			{
				if ( selected < first )
					first = selected;

				while ( first < selected && this.GetTabsWidth( widths, first, selected ) > this.Width )
					first++;
			}

			int x = 0;
			for ( int i = first; i < tabs.Count; i++ )
			{
				result.Add( new DictionaryEntry( tabs[i], new Rectangle( x, 0, widths[i], this.Height ) ) );
				x += widths[i];
			}

			return result;
		}

		private int GetTabsWidth( int[] widths, int first, int last )
		{
			int width = 0;
			for ( int i = first; i <= last; i++ )
				width += widths[i];

			return width;
		}

		/// <summary>The tab at a point of the strip, or null.</summary>
		internal MdiTab TabFromPoint( Point clientPoint )
		{
			foreach ( DictionaryEntry entry in this.GetTabRectangles() )
			{
				if ( ( (Rectangle)entry.Value ).Contains( clientPoint ) )
					return (MdiTab)entry.Key;
			}

			return null;
		}

		protected override void OnMouseDown( MouseEventArgs e )
		{
			base.OnMouseDown( e );

			if ( e.Button != MouseButtons.Left )
				return;

			MdiTab tab = this.TabFromPoint( new Point( e.X, e.Y ) );
			if ( null != tab && tab.CanActivate )
				tab.Activate();
		}

		protected override void OnPaint( PaintEventArgs e )
		{
			base.OnPaint( e );

			Graphics g = e.Graphics;
			MdiTab activeTab = this.manager.ActiveTab;

			foreach ( DictionaryEntry entry in this.GetTabRectangles() )
			{
				MdiTab tab = (MdiTab)entry.Key;
				Rectangle rect = (Rectangle)entry.Value;
				bool selected = tab == this.tabGroup.SelectedTab;

				if ( selected )
					g.FillRectangle( SystemBrushes.Window, rect );

				Font font = selected && tab == activeTab ? new Font( this.Font, FontStyle.Bold ) : this.Font;
				TextRenderer.DrawText( g, tab.Text, font, rect, SystemColors.ControlText,
					TextFormatFlags.HorizontalCenter | TextFormatFlags.VerticalCenter | TextFormatFlags.SingleLine
					| ( this.manager.UseMnemonics ? 0 : TextFormatFlags.NoPrefix ) );

				if ( font != this.Font )
					font.Dispose();

				g.DrawRectangle( SystemPens.ControlDark, rect.X, rect.Y, rect.Width - 1, rect.Height - 1 );
			}

			g.DrawLine( SystemPens.ControlDark, 0, this.Height - 1, this.Width, this.Height - 1 );
		}
	}
}
