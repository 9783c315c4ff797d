using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.ComponentModel.Design.Serialization;
using System.Drawing;
using System.Reflection;
using System.Resources;
using System.Security;
using System.Security.Permissions;
using System.Text;
using System.Threading;
using System.Windows.Forms;


using Infragistics.Shared;
using Infragistics.Win;
using Infragistics.Win.UltraWinTabs;
using Infragistics.Win.IGControls;

namespace Infragistics.Win.UltraWinTabbedMdi
{
	/// <summary>
	/// Component used to add tabbed document mdi support to an MDI application</summary>
	public partial class UltraTabbedMdiManager : UltraComponentControlManagerBase, Infragistics.Shared.IUltraLicensedComponent, Infragistics.Win.UltraWinTabbedMdi.IImageListProvider, ISupportInitialize, Infragistics.Win.UltraWinTabs.ITabbedMdiManager
	{
        #region MdiTab Related Methods

        private MdiTab GetTabFromForm(Form form, bool verifyFormIsInitialized, bool verifyTabGroup, bool createIfNull)
        {
            // Looks in visible tab groups, including nested ones, first and then in hidden tabs.
            // The flags below only decide what happens to a tab that was found, or whether one is
            // created.
            MdiTab tab = this.GetTabFromForm( form );

            // if we have the tab for the specified form
            //
            if ( tab != null )
            {
                // if requested, initialize the tab
                //
                if ( verifyFormIsInitialized && ! tab.IsFormInitialized )
                    this.InitializeTabFormSettings( tab );

                // While an InitializeTab handler is running, adding or removing tab groups is
                // skipped, so that changes the handler makes to the tab do not start group changes
                // in the middle of the event.
                bool inProgressTabPropChange = EventManager.InProgress( TabbedMdiEventIds.InitializeTab );

                // Short cut the tab group processing if an InitializeTab is in progress.
                // 
                if ( verifyTabGroup && !inProgressTabPropChange )
                {
                    // and the form is visible, but doesn't have a tab group
                    //
                    if ( tab.IsFormVisible 
                        && tab.TabGroup == null )
                        this.AddTabToTabGroup( tab );

                        // if the form is not visible, but belongs to a tab
                        // group, remove the tab from the tab group
                        //
                    else if ( ! tab.IsFormVisible 
                        && tab.TabGroup != null )
                        this.RemoveTabFromTabGroup( tab );
                }
            }
            else if ( createIfNull 
                // Check for IsRestoringTabs flag as well to prevent recursion.
                // 
                && this.MdiParent != null && ! this.IsRestoringTabs
                && !this.restoringTabGroup
                && null != form && form.IsMdiChild
                && form.MdiParent == MdiParent && false == form.IsDisposed 
                // If the form was disposed or is being disposed, not prudent to try and create tabs.
                // 
                && !form.Disposing && !this.IsDisposing )
            {
                // if the form doesn't have a tab and we're tracking form events (that is, the user
                // didn't manually create the tabs) create the tabs for the forms
                //
                this.CreateTabsForForms( new Form[] { form } );
                tab = this.GetTabFromForm( form );
            }

            return tab;
        }

        private MdiTab GetTabFromForm( Form form )
        {
            // loop over every tab group (including nested tab groups)
            //
            foreach( MdiTabGroup tabGroup in this.TabGroups.GetNestedTabGroups( true ) )
            {
                // loop over every tab within the tab group
                //
                foreach( MdiTab tab in tabGroup.Tabs )
                    if ( tab.Form == form )
                        return tab;
            }

            // loop over every tab
            //
            foreach ( MdiTab tab in this.HiddenTabs )
                if ( tab.Form == form )
                    return tab;

            // form doesn't have a tab
            //
            return null;
        }

		#endregion // MdiTab Related Methods

		#region Caching lastActiveTabGroup

		/// <summary>
		/// Keeps the group of the active tab. When there is no active tab, the cached group is kept
		/// only while it still belongs to this manager and has a valid index. Otherwise it is
		/// cleared, so a removed group is never handed back.
		/// </summary>
		private void CacheLastActiveTabGroup()
		{
			MdiTab tab = this.ActiveTab;
			if ( null != tab && null != tab.TabGroup && tab.TabGroup != this.lastActiveTabGroup )
				this.lastActiveTabGroup = tab.TabGroup;
			else if ( null == tab && null != this.lastActiveTabGroup )
			{
				// A negative index or a null manager means the group has been taken out of the
				// collection.
				if ( null == this.lastActiveTabGroup.Manager || this.lastActiveTabGroup.Index < 0 )
					this.lastActiveTabGroup = null;
			}
		}

		#endregion // Caching lastActiveTabGroup

		#region SuspendLayout & ResumeLayout methods

		private int SuspendLayout()
		{
			// Suspend requests are counted, so calls may nest. Each call must be paired with one
			// ResumeLayout.
			return ++this.suspendLayoutRequests;
		}

		/// <summary>
		/// Only the resume that brings the count back to zero repositions anything. For example,
		/// after two suspends the first resume returns 1 and does no layout, and the second returns
		/// 0 and lays out if asked. A resume with no pending suspend does nothing and returns 0.
		/// </summary>
		private int ResumeLayout( bool positionControls )
		{
			// we're not suspend flag, don't do anything
			if ( this.suspendLayoutRequests == 0 )
				return 0;

			// decrement the suspend layout flag
			//
			this.suspendLayoutRequests--;

			// if all the requests have been resumed...
			//
			if ( this.suspendLayoutRequests == 0 )
			{
				// if desired, position the tab group controls
				//
				if ( positionControls )
				{
					// position and size the tab groups
					//
					this.PositionAndSizeTabGroups();
				}
			}

			return this.suspendLayoutRequests;
		}

		#endregion // SuspendLayout & ResumeLayout methods

		#region GetTabGroupFromSplitter Method

		private MdiTabGroup GetTabGroupFromSplitter( SplitterBarControl splitter )
		{
			if ( null != splitter )
			{
				foreach ( MdiTabGroup tabGroup in this.TabGroups.GetNestedTabGroups( false ) )
				{
					// Linear search over the non-leaf-only group list, comparing against each
					// group's splitter entry.
					if ( this.SplitterControls[ tabGroup ] == splitter )
						return tabGroup;
				}
			}

			return null;
		}

		#endregion // GetTabGroupFromSplitter Method

		#region CachedMdiClientSize Method

		private void CachedMdiClientSize()
		{
			this.lastMdiClientSize = this.MdiClientSize;
		}

		#endregion // CachedMdiClientSize Method

		#region ResetComponent

		private void ResetComponent( bool deserializing )
		{
			// The many resets below would each trigger a layout. Suspending turns them into one
			// positioning pass in the finally block, which runs even if a reset throws.
			this.SuspendLayout();
			try
			{
				this.ResetAllowHorizontalTabGroups();
				this.ResetAllowVerticalTabGroups();
				this.ResetAppearance();
				this.ResetAppearances();
				this.ResetCursor();
				
				// only reset the image list if we're not deserializing
				// since the Tag is serialized rather than the image list
				//
				if ( !deserializing )
					this.ResetImageList();

				this.ResetImageSize();
				this.ResetImageTransparentColor();
				this.ResetMaxTabGroups();
				this.ResetOrientation();
				this.ResetShowToolTips();
				this.ResetSplitterAppearance();
				this.ResetSplitterBorderStyle();
				this.ResetSplitterWidth();
				this.ResetTabGroups();
				this.ResetTabGroupSettings();
				this.ResetTabSettings();
				this.ResetUseMnemonics();
				this.ResetBorderColor();

				this.BorderStyle = MdiClientBorderStyle.Solid;

				this.ResetAllowNestedTabGroups();

				this.ResetMaximizedTabGroupDisplayStyle();

				this.ResetIsActiveTabGroupMaximized();

				this.ResetAllowMaximize();

				this.AlphaBlendMode = AlphaBlendMode.Disabled;
				this.FlatMode = false;
				this.SupportThemes = true;
                this.Enabled = true;
			}
			finally
			{
				this.ResumeLayout( true );
			}
		}

		#endregion // ResetComponent

		#region ReactivateFocusedControl Method

		//	the focus isn't always moved to the newly shown tab group control
		//	correctly so we need to do it ourselves
		//
		private void ReactivateFocusedControl( Control control )
		{
			// Walks down only the chain of controls that contains focus. At each level it stops at
			// the first child holding focus, so at most one path is visited.
			if ( control == null || !control.ContainsFocus )
				return;

			if ( control.Focused )
			{
				// Moving focus away and back forces the focused control to take focus again after
				// the redraw.
				using( FocusHelper focusHelper = new FocusHelper() )
				{
					focusHelper.ToggleFocus( control );
				}
			}

			foreach( Control child in control.Controls )
			{
				if ( child.Focused || child.ContainsFocus )
				{
					this.ReactivateFocusedControl( child );
					break;
				}
			}
		}

		#endregion //ReactivateFocusedControl

		#region SetRedraw Method

		private void SetRedraw( bool redrawOn )
		{
			// Once unmanaged code rights have failed, this is never retried and redraw is left as
			// it is.
			if ( null == this.mdiClient || false == this.hasUnmanagedCodeRights )
				return;

			SecurityPermission sp = new SecurityPermission( SecurityPermissionFlag.UnmanagedCode );

			try
			{
				// The native redraw call needs unmanaged code permission. The assert lets callers
				// that lack it still reach this point, and if the assert itself is refused, the
				// SecurityException turns the feature off.
				sp.Assert();

				// turn redraw for the MdiClient on or off
				NativeWindowMethods.SetRedraw( this.mdiClient, redrawOn, redrawOn );

				// re-apply the focus on redraw
				if ( redrawOn && null != this.mdiClient )
					this.ReactivateFocusedControl( this.mdiClient );
			}
			catch ( SecurityException )
			{
				// Latch the failure so later calls return at once instead of throwing again.
				this.hasUnmanagedCodeRights = false;
			}
		}

		#endregion // SetRedraw Method

		#region UpdateBorderStyle

		private void UpdateBorderStyle()
		{
			if ( this.IsMdiClientSubclassed )
				this.mdiClientSubclasser.VerifyBorderStyle();
		}

		#endregion // UpdateBorderStyle

		#region DisableMdiClientRedraw

		private void DisableMdiClientRedraw()
		{
			// Sending the redraw message needs a live handle, so a control with no handle, or one
			// that is disposed or being disposed, is skipped.
			if ( null != this.mdiClient && this.mdiClient.IsHandleCreated 
				&& !this.mdiClient.IsDisposed && !this.mdiClient.Disposing )
			{
				NativeWindowMethods.SetRedraw( this.mdiClient, false, false );
			}
		}

		#endregion // DisableMdiClientRedraw

		#region DelayedRedraw

		private void DelayedRedraw()
		{
			// Only one delayed redraw is queued at a time.
			if ( ! this.WaitingForDelayedRedraw )
			{
				// BeginInvoke needs a created handle. Without a parent handle, the redraw waits
				// for the next application idle.
				if ( null == this.MdiParent || false == this.MdiParent.IsHandleCreated )
				{
					this.hookedIdle = true;
					Application.Idle += new EventHandler( this.OnApplicationIdle );
				}
				else
				{
					this.delayedRedraw = this.MdiParent.BeginInvoke( new MethodInvoker( this.DelayedMdiClientRedraw ) );
				}
			}
		}

		#endregion // DelayedRedraw

		#region RefreshSplitterIntersections

		private void RefreshSplitterIntersections()
		{
			UIElementBorderStyle borderStyle = this.SplitterBorderStyleResolved;
			// Only the left border width is used, since splitter borders are drawn evenly on all
			// sides.
			int splitterBorderWidth = DrawUtility.CalculateBorderWidths( borderStyle, Border3DSide.All, null ).Left;
			// Intersections only exist where splitters of nested groups cross, and only matter
			// when the splitter has a visible border.
			bool intersectionsNeeded = this.HasNestedTabGroups && splitterBorderWidth > 0;
			int halfBorderWidth = 0;
			switch ( borderStyle )
			{
				case UIElementBorderStyle.Dotted:
				case UIElementBorderStyle.Dashed:
				case UIElementBorderStyle.Solid:
					// For the flat border styles the rectangle is shrunk across its thickness by
					// one border width, while the other call below grows its length. For example,
					// a vertical splitter with width 1 gets Inflate(-1, 1).
					halfBorderWidth = -splitterBorderWidth;
					break;
			}

			foreach ( MdiTabGroup tabGroup in this.TabGroups.GetNestedTabGroups( false ) )
			{
				SplitterBarControl splitter = this.SplitterControls[ tabGroup ] as SplitterBarControl;
				if ( null != splitter )
				{
					// Old intersections are always cleared first, so a layout that no longer needs
					// them leaves none behind.
					splitter.RemoveIntersections( );

					if ( !intersectionsNeeded )
						continue;

					Rectangle splitterRect = this.TabGroupManager.GetSplitterControlRectangle( tabGroup );

					if ( splitter.Orientation == Orientation.Vertical )
						splitterRect.Inflate( halfBorderWidth, splitterBorderWidth );
					else
						splitterRect.Inflate( splitterBorderWidth, halfBorderWidth );

					MdiTabGroup currentTabGroup;
					MdiTabGroup firstIntersectionTabGroup;
					MdiTabGroup secondIntersectionTabGroup;
					// Climbs the ancestors and looks only at those split across the splitter's
					// orientation. A side that finds nothing stays null, so higher ancestors are
					// tried, and the loop stops once both sides are found or at the root.
					for ( currentTabGroup = tabGroup.Parent, firstIntersectionTabGroup = null, secondIntersectionTabGroup = null;
						 currentTabGroup != null && ( firstIntersectionTabGroup == null || secondIntersectionTabGroup == null );
						 currentTabGroup = currentTabGroup.Parent )
					{
						if ( currentTabGroup.ParentOrientation == splitter.Orientation )
							continue;

						if ( firstIntersectionTabGroup == null )
							firstIntersectionTabGroup = this.AddSplitterIntersection( currentTabGroup, RelativePosition.Left, splitterRect );

						if ( secondIntersectionTabGroup == null )
							secondIntersectionTabGroup = this.AddSplitterIntersection( currentTabGroup, RelativePosition.Right, splitterRect );
					}
				}
			}
		}

		private MdiTabGroup AddSplitterIntersection( MdiTabGroup tabGroup, RelativePosition relativePosition, Rectangle splitterRect )
		{
			MdiTabGroup adjacentTabGroup;

			if ( relativePosition == RelativePosition.Left )
			{
				// When there is no previous group, the lookup returns the same group, which means
				// there is nothing on that side.
				adjacentTabGroup = TabGroupFromPosition( tabGroup, MdiTabGroupPosition.Previous );

				if ( adjacentTabGroup == tabGroup )
					return null;
			}
			else
			{
				// The right side uses this group's own splitter, which exists only when the group
				// needs one.
				if ( !this.TabGroupManager.NeedsSplitter( tabGroup ) )
					return null;

				adjacentTabGroup = tabGroup;
			}

			Rectangle tabGroupRect = this.TabGroupManager.GetSplitterControlRectangle( adjacentTabGroup );

			// An empty rectangle means that splitter has no area, so nothing is added. The group
			// is still returned, which stops that side of the search.
			if ( !tabGroupRect.IsEmpty && splitterRect.IntersectsWith( tabGroupRect ) )
			{
				SplitterBarControl splitter = this.SplitterControls[ adjacentTabGroup ] as SplitterBarControl;
				splitter.AddIntersection( splitterRect );
			}

			return adjacentTabGroup;
		}

		#endregion // RefreshSplitterIntersections

		#region InvalidateControls

		internal void InvalidateControls( bool dirtyChildElements, bool invalidate, bool splitterControls, bool tabGroupControls )
		{
			UIElement mainUIElement;

			if ( tabGroupControls )
			{
				foreach ( MdiTabGroupControl tabGroupControl in this.TabGroupControls.Values )
				{
					mainUIElement = ( (IUltraControlElement)tabGroupControl ).MainUIElement;

					if ( null != mainUIElement )
					{
						if ( dirtyChildElements )
							mainUIElement.DirtyChildElements( invalidate && mainUIElement.Control.IsHandleCreated && !mainUIElement.IsDrawing );
						else if ( invalidate && mainUIElement.Control.IsHandleCreated )
							mainUIElement.Invalidate( false );
					}
				}
			}

			if ( splitterControls )
			{
				SplitterBarControl splitterBarControl;

				// Splitters are kept in a map keyed by the tab group that owns them.
				foreach ( MdiTabGroup tabGroup in this.SplitterControls.Keys )
				{
					splitterBarControl = (SplitterBarControl) this.SplitterControls[ tabGroup ];
					mainUIElement = ( (IUltraControlElement)splitterBarControl ).MainUIElement;

					if ( null != mainUIElement )
					{
						if ( dirtyChildElements )
							mainUIElement.DirtyChildElements( invalidate && mainUIElement.Control.IsHandleCreated && !mainUIElement.IsDrawing );
						else if ( invalidate && mainUIElement.Control.IsHandleCreated )
							mainUIElement.Invalidate( false );
					}
				}
			}
		}

		#endregion // InvalidateControls

		#region Context Menu Creation and Handling

		#region InitializeTabContextMenu

		private void InitializeTabContextMenu( MdiTab tab, MdiTabContextMenu menuType )
		{
			// remove all items from the default context menu
			//
			this.TabContextMenu.MenuItems.Clear();

			// if we don't have a tab or tab group, punt
			//
			if ( tab == null || tab.TabGroup == null )
				return;

			// cache off some of the values to make the code less cluttered
			//
			MdiTabGroup tabGroup = tab.TabGroup;
			// Moves target neighbouring leaf groups. Either neighbour is null at the ends, which
			// turns off that move.
			MdiTabGroup previousTabGroup = tabGroup.PreviousLeafTabGroup;
			MdiTabGroup nextTabGroup = tabGroup.NextLeafTabGroup;
			bool canCreateHorizontalGroup = this.CanCreateHorizontalGroup;
			bool canCreateVerticalGroup = this.CanCreateVerticalGroup;
			bool canMoveToNextPosition = nextTabGroup != null;
			bool canMoveToPreviousPosition = previousTabGroup != null;
			bool canClose = tab.SettingsResolved.AllowClose;
			bool canMaximize = this.AllowMaximize;

			// A split needs at least one tab to stay behind.
			if ( tabGroup.Tabs.Count == 1 )
			{
				// if this is the only tab in the tab group, don't allow
				// a split since the split would result in the same layout
				//
				canCreateVerticalGroup = false;
				canCreateHorizontalGroup = false;
			}

			// Moving to another group, or splitting off a new one, is offered only when the tab
			// may be dragged across groups. A move also needs the target group to accept drops.
			if ( tab.SettingsResolved.AllowDrag != MdiTabDragStyle.WithinAndAcrossGroups )
			{
				canMoveToNextPosition = false;
				canMoveToPreviousPosition = false;
				canCreateVerticalGroup = false;
				canCreateHorizontalGroup = false;
			}
			else
			{
				if ( canMoveToNextPosition && ! nextTabGroup.SettingsResolved.AllowDrop )
					canMoveToNextPosition = false;

				if ( canMoveToPreviousPosition && ! previousTabGroup.SettingsResolved.AllowDrop )
					canMoveToPreviousPosition = false;
			}

			switch ( menuType )
			{
				case MdiTabContextMenu.Default:
					
					if ( canClose )
					{
						// add the 'Close' menu
						//
						this.TabContextMenu.MenuItems.Add( GetMenuItem( MdiTabMenuItems.Close ) );

						// add the separator if needed
						//
						GetMenuItem( MdiTabMenuItems.CloseSeparator );
						// The separator after Close is added only when some item follows it.
						// Maximize adds its own separator whenever anything is already in the
						// menu.
						if ( canCreateHorizontalGroup || canCreateVerticalGroup
							|| canMoveToNextPosition || canMoveToPreviousPosition )
							this.TabContextMenu.MenuItems.Add( GetMenuItem( MdiTabMenuItems.CloseSeparator ) );
					}

					// add the 'create' menus (if needed)
					//
					if ( canCreateHorizontalGroup )
						this.TabContextMenu.MenuItems.Add( GetMenuItem( MdiTabMenuItems.NewHorizontalGroup ) );

					if ( canCreateVerticalGroup )
						this.TabContextMenu.MenuItems.Add( GetMenuItem( MdiTabMenuItems.NewVerticalGroup ) );

					// add the 'move' menus (if needed)
					//
					if ( canMoveToNextPosition )
						this.TabContextMenu.MenuItems.Add( GetMenuItem( MdiTabMenuItems.MoveToNextGroup ) );

					if ( canMoveToPreviousPosition )
						this.TabContextMenu.MenuItems.Add( GetMenuItem( MdiTabMenuItems.MoveToPreviousGroup ) );

					// add the 'maximize' menu
					//
					if ( canMaximize )
					{
						// add the separator if needed
						//
						if ( this.TabContextMenu.MenuItems.Count > 0 )
							this.TabContextMenu.MenuItems.Add( GetMenuItem( MdiTabMenuItems.MaximizeSeparator ) );

						this.TabContextMenu.MenuItems.Add( GetMenuItem( MdiTabMenuItems.Maximize ) );
					}

					break;

				case MdiTabContextMenu.Reposition:

					// add the 'create' menus (if needed)
					//
					if ( canCreateHorizontalGroup )
						this.TabContextMenu.MenuItems.Add( GetMenuItem( MdiTabMenuItems.NewHorizontalGroup ) );

					if ( canCreateVerticalGroup )
						this.TabContextMenu.MenuItems.Add( GetMenuItem( MdiTabMenuItems.NewVerticalGroup ) );

					// add the 'move' menus (if needed)
					//
					if ( canMoveToNextPosition )
						this.TabContextMenu.MenuItems.Add( GetMenuItem( MdiTabMenuItems.MoveToNextGroup ) );

					if ( canMoveToPreviousPosition )
						this.TabContextMenu.MenuItems.Add( GetMenuItem( MdiTabMenuItems.MoveToPreviousGroup ) );

					// add the separator if needed
					//
					if ( canCreateHorizontalGroup || canCreateVerticalGroup
						|| canMoveToNextPosition || canMoveToPreviousPosition )
					{
						// In the Reposition menu, Cancel is always the last item, and a separator
						// goes before it only when there are actions above it.
						this.TabContextMenu.MenuItems.Add( GetMenuItem( MdiTabMenuItems.CancelSeparator ) );
					}

					// add the 'cancel' menu
					//
					this.TabContextMenu.MenuItems.Add( GetMenuItem( MdiTabMenuItems.Cancel ) );

					break;
			}


		}

		#endregion // InitializeTabContextMenu

		#region GetMenuType

		/// <summary>
		/// The index in the cache array is the enum value of the item. An item that is unknown or
		/// not cached gives -1, which is not a defined value.
		/// </summary>
		internal MdiTabMenuItems GetMenuType( MenuItem menuItem )
		{
			if ( null != this.menuItems && null != menuItem )
			{
				for ( int i = 0; i < this.menuItems.Length; i++ )
				{
					if ( this.menuItems[i] == menuItem )
						return (MdiTabMenuItems)i;
				}
			}

			return (MdiTabMenuItems)(-1);
		}

		#endregion // GetMenuType

		#region GetMenuItem

		private MenuItem GetMenuItem( MdiTabMenuItems menuItem )
		{
			// The array has one slot per enum value, so indexing by the enum assumes the values
			// run from zero with no gaps.
			if ( null == this.menuItems )
				this.menuItems = new MenuItem[ Enum.GetValues( typeof( MdiTabMenuItems ) ).Length ];

			int item = (int)menuItem;
			// Items are created once and reused. A slot is emptied when its item is disposed, so
			// the next call creates it again.
			if ( null == this.menuItems[item] )
			{
				switch ( menuItem )
				{
					// create close menu
					case MdiTabMenuItems.Close:
						this.menuItems[item] = new IGMenuItem( SR.GetString( "MenuItemClose" ), this.MenuItemClickHandler );
						break;

					// create close separator
					case MdiTabMenuItems.CloseSeparator:
						this.menuItems[item] = new IGMenuItem( "-" );
						break;

					// create horizontal dock splitting menu
					case MdiTabMenuItems.NewHorizontalGroup:
						this.menuItems[item] = new IGMenuItem( SR.GetString( "MenuItemNewHorizontalGroup" ), this.MenuItemClickHandler );
						((IGMenuItem)this.menuItems[item]).Image = this.NewHorizontalGroupImage;
						break;

					// create vertical dock splitting menu
					case MdiTabMenuItems.NewVerticalGroup:
						this.menuItems[item] = new IGMenuItem( SR.GetString( "MenuItemNewVerticalGroup" ), this.MenuItemClickHandler );
						
						if ( this.ViewStyle == ViewStyle.VisualStudio2005 )
							((IGMenuItem)this.menuItems[item]).Image = this.NewVerticalGroupImageVS2005;
						else
							((IGMenuItem)this.menuItems[item]).Image = this.NewVerticalGroupImage;
						break;

					// create move to next menu
					case MdiTabMenuItems.MoveToNextGroup:
						this.menuItems[item] = new IGMenuItem( SR.GetString( "MenuItemMoveToNextGroup" ), this.MenuItemClickHandler );
						break;

					// create move to previous menu
					case MdiTabMenuItems.MoveToPreviousGroup:
						this.menuItems[item] = new IGMenuItem( SR.GetString( "MenuItemMoveToPreviousGroup" ), this.MenuItemClickHandler );
						break;

					// create 'cancel' separator
					case MdiTabMenuItems.CancelSeparator:
						this.menuItems[item] = new IGMenuItem( "-" );
						break;

					// create 'cancel' menu
					case MdiTabMenuItems.Cancel:
						this.menuItems[item] = new IGMenuItem( SR.GetString( "MenuItemCancel" ), this.MenuItemClickHandler );
						break;
					
					// create maximize menu
					case MdiTabMenuItems.Maximize:
						this.menuItems[item] = new IGMenuItem( SR.GetString( "MenuItemMaximize" ), this.MenuItemClickHandler );
						this.menuItems[item].Checked = this.IsActiveTabGroupMaximized;
						break;

					// create 'maximize' separator
					case MdiTabMenuItems.MaximizeSeparator:
						this.menuItems[item] = new IGMenuItem( "-" );
						break;
				}

				// listen for the menu being disposed so we can null out the reference
				//
				this.menuItems[item].Disposed += this.MenuItemDisposedHandler;

			}
			else
			{
				// For a reused item, text is loaded again so resource changes show up, and
				// Maximize gets its check state from the current maximize state. Separators are
				// left unchanged.
				switch ( menuItem )
				{
					case MdiTabMenuItems.Close:
						this.menuItems[item].Text = SR.GetString( "MenuItemClose" );
						break;

					case MdiTabMenuItems.NewHorizontalGroup:
						this.menuItems[item].Text = SR.GetString( "MenuItemNewHorizontalGroup" );
						break;

					case MdiTabMenuItems.NewVerticalGroup:
						if ( this.ViewStyle == ViewStyle.VisualStudio2005 )
							((IGMenuItem)this.menuItems[item]).Image = this.NewVerticalGroupImageVS2005;
						else
							((IGMenuItem)this.menuItems[item]).Image = this.NewVerticalGroupImage;

						this.menuItems[item].Text = SR.GetString( "MenuItemNewVerticalGroup" );
						break;

					case MdiTabMenuItems.MoveToNextGroup:
						this.menuItems[item].Text = SR.GetString( "MenuItemMoveToNextGroup" );
						break;

					case MdiTabMenuItems.MoveToPreviousGroup:
						this.menuItems[item].Text = SR.GetString( "MenuItemMoveToPreviousGroup" );
						break;

					case MdiTabMenuItems.Cancel:
						this.menuItems[item].Text = SR.GetString( "MenuItemCancel" );
						break;

					case MdiTabMenuItems.Maximize:
						this.menuItems[item].Text = SR.GetString( "MenuItemMaximize" );
						this.menuItems[item].Checked = this.IsActiveTabGroupMaximized;
						break;

				}
			}

			return this.menuItems[item];
		}

		#endregion // GetMenuItem

		#region OnContextMenuPopup

		/// <summary>
		/// Handles popups of both the tab menu and other menus. For any other menu the cached tab
		/// is cleared, so a later click cannot act on a stale tab.
		/// </summary>
		private void OnContextMenuPopup( object sender, EventArgs e )
		{
			// if we're ignoring, bail out
			//
			if ( this.ignoreContextMenuPopup )
				return;

			if ( sender == this.tabContextMenu )
			{
				// check to see if we have a tab at the mouse position
				//
				MdiTab tab = this.TabFromPoint( Control.MousePosition );

				// if we don't have a tab, punt
				//
				if ( tab == null )
				{
					// With no tab under the mouse, the menu is emptied so it shows nothing.
					this.tabContextMenu.MenuItems.Clear();
					return;
				}

				// Order matters: default items first, then the custom tab, then the event. This
				// way the event handler sees and can change the final menu.
				this.InitializeTabContextMenu( tab, MdiTabContextMenu.Default );

				// let the custom tab initialize the menu
				//
				ICustomMdiTab customMdiTab = tab.CustomMdiTab;
				if ( customMdiTab != null )
					customMdiTab.InitializeMenu( this.TabContextMenu );

                
				// cache off the tab we're currently on so we can use it later
				//
				this.tabForContextMenu = tab;

                // raise the initialize event
                //
                MdiTabContextMenuEventArgs eventArgs = new MdiTabContextMenuEventArgs( this, tab, this.TabContextMenu, MdiTabContextMenu.Default );
                this.InvokeEvent( TabbedMdiEventIds.InitializeContextMenu, eventArgs );

                // if the eventargs is cancel, then punt
				//
				if ( eventArgs.Cancel )
				{
					// Cancelling the event empties the menu instead of stopping the popup.
					this.TabContextMenu.MenuItems.Clear();
					return;
				}
			}
			else
			{
				// reset the tab just for good measure
				//
				this.tabForContextMenu = null;
			}
		}

		#endregion // OnContextMenuPopup

		#region OnMenuItemClick

		private void OnMenuItemClick( object sender, EventArgs e )
		{
			// make sure we cached off the tab when the context menu was
			// initialized. we need this tab to perform the operation
			//
			if ( this.tabForContextMenu == null )
				return;

			// get the type of menu item that was clicked
			//
			MdiTabMenuItems menuType = this.GetMenuType( sender as MenuItem );
			
			// cache off the selected tab before we released the tabForContextMenu
			// reference
			//
			MdiTab tab = this.tabForContextMenu;

			// perform the action associated with the menu item
			//
			if( null == tab )
				return;

			switch ( menuType )
			{
				// close the tab associated with the menu
				//
				case MdiTabMenuItems.Close:
					tab.Close();
					break;

				// move the target tab to the next tab group
				//
				case MdiTabMenuItems.MoveToNextGroup:
					// Move and split items are only offered when the target exists, so the
					// neighbouring group is not null here.
					this.MoveToGroup( tab, tab.TabGroup.NextLeafTabGroup );

					// activate the tab we just moved if we can
					// if we can't we don't want to have to set the 
					// selected tab back to what it was
					//
					if ( tab.CanActivate )
						tab.Activate();
					break;

				// move the target tab to the previous tab group
				//
				case MdiTabMenuItems.MoveToPreviousGroup:
					this.MoveToGroup( tab, tab.TabGroup.PreviousLeafTabGroup );

					// activate the tab we just moved if we can
					// if we can't we don't want to have to set the 
					// selected tab back to what it was
					//
					if ( tab.CanActivate )
						tab.Activate();
					break;

				// create a new tab group to the right of the 
				// current tab group and move the target tab to it
				//
				case MdiTabMenuItems.NewHorizontalGroup:
					this.MoveToNewGroup( tab, tab.TabGroup, RelativePosition.Right, Orientation.Horizontal );

					// activate the tab we just moved if we can
					// if we can't we don't want to have to set the 
					// selected tab back to what it was
					//
					if ( tab.CanActivate )
						tab.Activate();
					break;

				// create a new tab group to the bottom of the 
				// current tab group and move the target tab to it
				//
				case MdiTabMenuItems.NewVerticalGroup:
					this.MoveToNewGroup( tab, tab.TabGroup, RelativePosition.Right, Orientation.Vertical );

					// activate the tab we just moved if we can
					// if we can't we don't want to have to set the 
					// selected tab back to what it was
					//
					if ( tab.CanActivate )
						tab.Activate();
					break;

				case MdiTabMenuItems.Maximize:
					this.IsActiveTabGroupMaximized = !this.IsActiveTabGroupMaximized;
					break;

				// don't do anything for these cases
				//
				case MdiTabMenuItems.Cancel:
				case MdiTabMenuItems.CloseSeparator:
				case MdiTabMenuItems.CancelSeparator:
				case MdiTabMenuItems.MaximizeSeparator:
					break;
			}
		}

		#endregion // OnMenuItemClick

		#region OnMenuItemDisposed

		private void OnMenuItemDisposed( object sender, EventArgs e )
		{
			MenuItem menuItem = sender as MenuItem;
			
			if ( menuItem == null )
				return;

			// Both handlers are detached, so a disposed item neither keeps this manager alive nor
			// sends a click.
			menuItem.Disposed -= this.MenuItemDisposedHandler;

			// First go detach the Click event handler, if we still have a reference to the item.
			// We may not if we are finalizing.
			//
			if ( !this.IsDisposing )
				try 
				{
					menuItem.Click -= this.MenuItemClickHandler;
				}
				catch ( NullReferenceException ) 
				{
					// Sometime we can't detach these events without blowing up, so've just wrap
					// it in a try / catch instead of trying to do additional checks.
				}

			// get the type of menu item that is being disposed
			//
			MdiTabMenuItems itemType = this.GetMenuType( menuItem );

			// set the corresponding menu item to null
			//
			if ( Enum.IsDefined( typeof( MdiTabMenuItems ), itemType ) )
				this.menuItems[ (int)itemType ] = null;
		}

		#endregion // OnMenuItemDisposed

		#endregion // Context Menu Creation and Handling

		#region WINDOWPOS Message Related Methods

		# region CanSetAllowDrop

		private bool CanSetAllowDrop
		{
			get
			{
				// Setting AllowDrop needs OLE drag and drop, which Windows Forms supports only on
				// an STA thread.
				return ! this.DesignMode && ApartmentState.STA == Thread.CurrentThread.ApartmentState;
			}
		}

		# endregion // CanSetAllowDrop

		#region InitializeAllowDrop

		private void InitializeAllowDrop( bool value )
		{
			// we don't want to do anything if we're initializing
			//
			if ( this.IsInitializing || this.DesignMode )
				return;

			// make sure that the thread apartment is STA. AllowDrop
			// can only be set on an STA thread
			//
			if ( !this.CanSetAllowDrop )
				return;

			// for each of the tabs...
			//
			foreach ( MdiTabGroupControl tabGroupControl in this.TabGroupControls.Values )
			{
				// reset the allow drop
				//
                tabGroupControl.AllowDrop = value;

			}
		}

		#endregion // InitializeAllowDrop
		#endregion // WINDOWPOS Message Related Methods

		#region IImageListProvider Members

		/// <summary>
		/// Returns the tabs ImageList for a 'tabs' enabled component
		/// </summary>
		ImageList IImageListProvider.ImageList	
		{
			get
			{ 
				return this.imageList;
			}
		}

		#endregion //IImageListProvider members

		#region ISupportInitialize Members

		void ISupportInitialize.BeginInit()
		{
			this.isInitializing = true;
			this.OnBeginInit();
		}

		void ISupportInitialize.EndInit()
		{
			// The flag is cleared before hooking the parent and raising end-of-init, so that work
			// runs as initialized rather than being skipped.
			this.isInitializing = false;
			this.HookMdiParent();

			this.OnEndInit();
		}

        [ DesignOnly(true)]
		[ EditorBrowsable( EditorBrowsableState.Never )]
		[ DesignerSerializationVisibility( DesignerSerializationVisibility.Hidden ) ]
		[ LocalizedCategory("LC_Design")]
		[ ParenthesizePropertyNameAttribute( true )]
		[ LocalizedDescription("LD_MenuItemInfo_P_About") ]
        [ MergableProperty( false ) ]    
        [ Editor( typeof( AboutDialogEditor ), typeof( System.Drawing.Design.UITypeEditor ) ) ]		
		public object About { get { return null; } }

		Infragistics.Shared.UltraLicense IUltraLicensedComponent.License
		{
			get { return this.license; }
		}

		#endregion
        
        #region ITabbedMdiManager Members

        bool Infragistics.Win.UltraWinTabs.ITabbedMdiManager.Enabled
        {
            get { return this.Enabled; }
            set { this.Enabled = value; } 
        }

        Form Infragistics.Win.UltraWinTabs.ITabbedMdiManager.MdiParent
        {
            get { return this.MdiParent; }
        }

        #endregion

        #region Visible

        /// <summary>
		/// Gets or sets a value indicating whether the object is visible.</summary>
		[ EditorBrowsable(EditorBrowsableState.Never) ]
		[ Browsable( false ) ]
		public override bool Visible
		{
			get
			{
				return base.Visible;
			}
			set
			{
				// Visibility follows the MDI parent, so setting it is not supported.
				throw new NotSupportedException( SR.GetString("LE_V2_Exception_48") );
			}
		}

		#endregion //Visible

        #region Infragistics.Shared.UltraComponentControlManagerBase Methods

		#region InvalidateControls

		/// <summary>
		/// Called to invalidate all objects under the manager.
		/// </summary>
		protected override void InvalidateControls()
		{
			this.InvalidateControls( false, true, true, true );
		}

		#endregion // InvalidateControls

		#region DirtyChildElements

		/// <summary>
		/// Called to invalidate all objects under the manager.
		/// </summary>
		protected override void DirtyChildElements()
		{
			this.InvalidateControls( true, true, true, true );
		}

		#endregion // DirtyChildElements

		#region ChangeControlsVisibleState

		/// <summary>
		/// Called to change the visible state of all controls under the manager.
		/// </summary>
		// Visible is an ambient property. Don't support it.
		//
		protected override void ChangeControlsVisibleState()
		{
			throw new NotSupportedException( SR.GetString("LE_V2_Exception_48") );
		}

		#endregion // ChangeControlsVisibleState

		#region ChangeControlsEnabledState

		/// <summary>
		/// Called to change the enabled state of all controls under the manager.
		/// </summary>
		protected override void ChangeControlsEnabledState()
		{
			// if we're initializing, don't worry about shuffling the controls around
			//
			if ( this.IsInitializing )
				return;

			if ( this.Enabled )
			{
				// When enabled, group controls are created before splitters because splitters are
				// keyed by their group. Disabling runs in the opposite order and then cascades the
				// plain MDI children.
				this.InitializeMdiTabForms( false );

				this.CreateTabGroupControls();
				this.CreateSplitterControls();

				this.UpdateBorderStyle();
				this.PositionAndSizeTabGroups();
			}
			else
			{
				this.RemoveSplitterControls( );

				this.RemoveTabGroupControls();
				this.InitializeMdiTabForms( true );

				this.UpdateBorderStyle();
				this.mdiClient.LayoutMdi( MdiLayout.Cascade );
			}
		}

		#endregion // ChangeControlsEnabledState

        #region EndUpdate
        
        /// <summary>
		/// Sets the IsUpdating property of the control to false, recalculates its child positions, and optionally invalidates the control.
		/// </summary>
		/// <param name="invalidate">True to invalidate the control after EndUpdate is called.</param>
		public override void EndUpdate(bool invalidate)
		{
            base.EndUpdate(invalidate);
            
			// Updating may have skipped layout, so tab groups are positioned again after the base
			// class finishes.
			this.PositionAndSizeTabGroups();
		}
		#endregion //EndUpdate

		#region OnPropertyChanged

		/// <summary>
		/// This method is called by PropertyChanged method to notify about the property change.
		/// </summary>
		/// <param name="e"></param>
		protected override void OnPropertyChanged( Infragistics.Shared.PropertyChangedEventArgs e )
		{
			#region Wrapped in an if-statement

			if ( e.ChangeInfo.PropId is TabbedMdiPropertyIds )
			{
				TabbedMdiPropertyIds id = (TabbedMdiPropertyIds) e.ChangeInfo.PropId;

				switch ( id )
				{
					case TabbedMdiPropertyIds.SplitterAppearance:
						// A splitter appearance change only repaints the splitters, without
						// dirtying the child elements.
						this.InvalidateControls( false, true, true, false );
						break;
				}
			}

			#endregion // Wrapped in an if-statement

			base.OnPropertyChanged( e );
		}

		#endregion // OnPropertyChanged

		#endregion // Infragistics.Shared.UltraComponentControlManagerBase Methods

		#region Events

		/// <summary>
		/// Event fired before a context menu for a tab is displayed.
		/// </summary>
		[ LocalizedDescription("LD_UltraTabbedMdiManager_E_InitializeContextMenu") ]
		[ LocalizedCategory("LC_Behavior") ]
		public event MdiTabContextMenuEventHandler InitializeContextMenu
		{
			add
			{
				this.Events.AddHandler( EventInitializeContextMenu, value );
			}
			remove
			{
				this.Events.RemoveHandler( EventInitializeContextMenu, value );
			}
		}

		/// <summary>
		/// Event fired before a tab is added, allowing properies to be initialized
		/// </summary>
		[ LocalizedDescription("LD_UltraTabbedMdiManager_E_InitializeTab") ]
		[ LocalizedCategory("LC_Appearance") ]
		public event MdiTabEventHandler InitializeTab
		{
			add
			{
				this.Events.AddHandler( EventInitializeTab, value );
			}
			remove
			{
				this.Events.RemoveHandler( EventInitializeTab, value );
			}
		}

		/// <summary>
		/// Event fired before a tab group is added, allowing properies to be initialized
		/// </summary>
		[ LocalizedDescription("LD_UltraTabbedMdiManager_E_InitializeTabGroup") ]
		[ LocalizedCategory("LC_Appearance") ]
		public event MdiTabGroupEventHandler InitializeTabGroup
		{
			add
			{
				this.Events.AddHandler( EventInitializeTabGroup, value );
			}
			remove
			{
				this.Events.RemoveHandler( EventInitializeTabGroup, value );
			}
		}

		/// <summary>
		/// Event fired when a tab is removed from the tab and needs to be restored
		/// </summary>
		[ LocalizedDescription("LD_UltraTabbedMdiManager_E_RestoreTab") ]
		[ LocalizedCategory("LC_Data") ]
		public event Infragistics.Win.UltraWinTabbedMdi.RestoreTabEventHandler RestoreTab
		{
			add
			{
				this.Events.AddHandler( EventRestoreTab, value );
			}
			remove
			{
				this.Events.RemoveHandler( EventRestoreTab, value );
			}
		}

		#endregion //Events
	}
}
