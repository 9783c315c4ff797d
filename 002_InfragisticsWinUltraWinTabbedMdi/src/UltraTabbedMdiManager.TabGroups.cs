using System;
using System.ComponentModel;
using System.Collections;
using System.Security;
using System.Windows.Forms;
using System.Runtime.Remoting;
using System.Drawing;
using System.Text;

using System.Collections.Generic;

using Infragistics.Shared;
using Infragistics.Win;
using Infragistics.Win.UltraWinTabbedMdi.Design;
using Infragistics.Win.UltraWinTabs;

namespace Infragistics.Win.UltraWinTabbedMdi
{
    #region UltraTabbedMdiManager

    /// <summary>
    /// Manages a variety of Tabbed Mdi operations for an MDI form.
    /// </summary>
    public partial class UltraTabbedMdiManager :						
					 UltraComponentControlManagerBase,
					 Infragistics.Shared.IUltraLicensedComponent,
					 IImageListProvider,
					 ISupportInitialize,
					 ITabbedMdiManager
    {
		#region Methods

		#region Private

		#region RemoveTabGroupTabItem

		/// <summary>
		/// When the removed tab was the first one displayed, the tab now at the same index, or the
		/// new last tab, becomes the first displayed. The group control gets a Reorder notification
		/// only when the group still has tabs.
		/// </summary>
		private void RemoveTabGroupTabItem ( MdiTabGroup tabGroup, MdiTab tab )
		{
			// If the tab being removed and the firstDisplayedTab of this tabgroup
			// is the same, then remove it and update the firstDisplayed tab to be
			// the tab at the same position
			if ( tabGroup.FirstDisplayedTab != tab )
			{
				tabGroup.Tabs.Remove ( tab );
			}
			else
			{
				int index = tab.Index;
				tabGroup.Tabs.Remove ( tab );

				// If the TabGroup now is empty, we just return
				if ( 0 == tabGroup.Tabs.Count )
					return;
					
				// For example, removing the tab at index 3 from 4 tabs leaves 3 tabs, so the index
				// is clamped to 2.
				int newIndex = System.Math.Max( 0, System.Math.Min ( tabGroup.Tabs.Count - 1, index ) );
				tabGroup.FirstDisplayedTab = tabGroup.Tabs[ newIndex ];
			}

			MdiTabGroupControl theTabGroupControl = tabGroup.Manager.GetTabGroupControl(tabGroup);

			if (theTabGroupControl != null)
				theTabGroupControl.AccessibilityNotifyClientsInternal(AccessibleEvents.Reorder, -1);
		}

		#endregion // RemoveTabGroupTabItem

		#region MoveTab

		// Moves the specified tab from its current tabGroup /tabGroupIndex to that specified by tabGroup and tabGroupIndex. 
		//
		// invokeMoveEvents is true to invoke the MdiTabMovingEventArgs and MdiTabMovedArgs so that the calling action
		// can get notified.
		//
		// Tabs can be moved out of one tabGroup and into another. They can be moved from the HiddenTabs. 
		// Tabs can be displayed from the HiddenTabs.
		//
		// This method returns true if the tab was successfully moved. For example, if the user has 
		// an event handler for the TabMoving event and Cancels the move, then this method will return false.
		//
		private bool MoveTab ( MdiTab tab, MdiTabGroup newTabGroup, int tabIndex, bool invokeDisplayEvents, bool invokeTabMoveEvents )
		{
			// fire TabMoving event ( the user can cancel )
			if ( invokeTabMoveEvents )
			{
				MdiTabMovingEventArgs eArgsMoving = new MdiTabMovingEventArgs ( tab, newTabGroup, tabIndex );
				InvokeEvent ( TabbedMdiEventIds.TabMoving, eArgsMoving );
				
				if ( eArgsMoving.Cancel )
					// return false if the move cancelled.
					return false;
			}

			// get the previous mdiTabGroup of the tab before the move.
			MdiTabGroup oldTabGroup = tab.TabGroup;

			// The finally block always resumes layout, caches the active group and checks the
			// maximized group, even if the insert throws.
			SuspendLayout();

            // Display events should fire only when the tab is moved between groups.
            MdiTabEventArgs eArgsDisplaying = null;

			try
			{
				// if the target tabGroup is the same as the source tabGroup than just move the collocation of the tab.
				if ( oldTabGroup != null && oldTabGroup == newTabGroup )
				{
					RepositionTabInTabGroup ( tab, tabIndex );
				}

				else
				{
					// Remove the tab from the old TabGroup's tabs collection or from
					// the hidden tabs collection.
					if ( oldTabGroup == null )
					{
						// A tab with no group is a hidden tab, so leaving the hidden state means
						// taking it out of HiddenTabs.
						this.HiddenTabs.Remove(tab);
					}
					else
					{
						RemoveTabGroupTabItem ( oldTabGroup, tab );
					}

					// Add the tab to the new TabGroup.
					newTabGroup.Tabs.Insert(tabIndex, tab);
					tab.InitializeOwner( newTabGroup );

					// Make sure that there is a selected tab in each of the two tab groups 
					// ( the old and the new tab groups ).
					//
					EnsureTabIsSelected ( newTabGroup, true );
					// oldTabGroup is null when the tab came from HiddenTabs.
					EnsureTabIsSelected ( oldTabGroup, true );

                    if (invokeDisplayEvents)
                    {
                        eArgsDisplaying = new MdiTabEventArgs(tab);
                        InvokeEvent(TabbedMdiEventIds.TabDisplaying, eArgsDisplaying);
                    }

					// Check to see if there is an empty tabGroup due to the move
					RemoveEmptyTabGroups();
				}
			}
			finally
			{
				CacheLastActiveTabGroup();

				// This must be done to ensure that if the MaximizedTabGroup has been
				// removed, that the MaximizationArea appears appropriately
				VerifyMaximizedTabGroup();

				// We use a finally block in case we got an exception while adding the tab
				ResumeLayout( true );
			}

			// TabDisplayed and TabMoved are raised after layout has resumed, so handlers see the
			// final arrangement. The displayed pair is raised only for moves between groups.
			if (null != eArgsDisplaying)
			{
				InvokeEvent( TabbedMdiEventIds.TabDisplayed, eArgsDisplaying );
			}

			// notify the listeners of the move if invokeMoveEvents
			if ( invokeTabMoveEvents )
			{
				MdiTabEventArgs eArgsMoved = new MdiTabEventArgs ( tab );
				InvokeEvent ( TabbedMdiEventIds.TabMoved, eArgsMoved );
			}

			return true;
		}

		#endregion // MoveTab

		#region RemoveTabFromTabGroup

		// This method removes a MdiTab from the TabGroup hierarchy. There are two possible
		// cases, either the tab is removed outright and no page is displayed for that MdiTab.
		// Or tab is sent back to the list of hidden tabs.
		// Generally when MdiTab is removed just inset it into the hidden tabs, checking of course,
		// if the tab still has a reference to its current MDI child and the MDI child still exists
		// and has not been disposed.
		private void RemoveTabFromTabGroup( MdiTab tab )
		{
            if ( null == tab )
                return;

			MdiTabGroup oldTabGroup = tab.TabGroup;

			// remove the tab from its TabGroup if any. Since we might want just to
			// hide the tab we need to check if the tags reference any MdiChild. If the MdiChild
			// has been disposed, we must not set the property values on it.
			if ( null != oldTabGroup )
			{
				RemoveTabGroupTabItem ( oldTabGroup, tab );
			}

			// A tab whose form is gone, disposed or no longer an MDI child is dropped completely,
			// and any cached references to it are cleared. Otherwise it becomes hidden, with the
			// manager as its owner, and is never added to HiddenTabs twice.
			if ( tab.Disposed || tab.MdiChild == null || tab.MdiChild.IsMdiChild == false || tab.MdiChild.IsDisposed || tab.MdiChild.Disposing )
			{
				tab.MdiChild = null;

				if ( HiddenTabs.Contains ( tab ) )
					HiddenTabs.Remove ( tab );

				tab.InitializeOwner ( null );

                if ( this.cachedActiveTab == tab )
                    this.cachedActiveTab = null;

                if ( this.lastActivatedTab == tab )
                    this.lastActivatedTab = null;
			}
			else
			{
				tab.InitializeOwner( this );

				if (!HiddenTabs.Contains(tab))
					HiddenTabs.Add ( tab );
			}

			// Since generally the tab that was removed was the selected tab (we removed it 
			// and added it to the hidden tabs collection), we need to make sure that some 
			// other tab in the old tab group is selected.
			//
			if ( oldTabGroup != null )
			{
				if ( oldTabGroup.HasTabs )
				{
					// A new selection is made only when the removed tab was selected or nothing is
					// selected, so the user's current choice is kept where possible.
					if ( null == oldTabGroup.SelectedTab || oldTabGroup.SelectedTab == tab )
						EnsureTabIsSelected( oldTabGroup, false );
				}
				else
				{
					RemoveEmptyTabGroups();
				}
			}

			CacheLastActiveTabGroup(); 
		}

		#endregion // RemoveTabFromTabGroup

		#region CreateTabsForForms

		// This method is utilized by AddMdiChildren to generate an array if MdiTabs
		// that will be added to the tabGroup.
		// An InitializeTab event is then raised for each MdiTab in the collection.
		// The visible tabs are added to the tabGroups.
		private void CreateTabsForForms( System.Windows.Forms.Form[] forms )
		{
			MdiTab[] tabs = CreateMdiTabs ( forms );

			if ( tabs == null || tabs.Length == 0 )
			{
				return;
			}

            // Add the tabs to the hidden tabs before raising the InitializeTab event because
            // people might do some additional operations in the InitializeTab event.
            // 
            for ( int i = 0; i < tabs.Length; i++ )
			{
				MdiTab tab = tabs[ i ];
                
				if ( tab.IsCustomTab )
					tab.PersistedInfo = tab.CustomMdiTab.UniqueId;

                tab.InitializeOwner(this);
				HiddenTabs.Add ( tab );

				Form mdiChild = tab.MdiChild;
            }

            for ( int i = 0; i < tabs.Length; i++ )
			{
				MdiTabEventArgs eArgs = new MdiTabEventArgs( tabs[ i ] );
				InvokeEvent ( TabbedMdiEventIds.InitializeTab, eArgs );
            }

            if ( this.Enabled )
            {
                // Only initialize the tabs after the InitializeTab events have been raised.
                // 
                foreach ( MdiTab tmpTab in tabs )
                    this.InitializeTabFormSettings( tmpTab );
            }

            // display the tabs for the forms that will appear on the tab groups	
            foreach ( MdiTab tab in tabs )
			{					
				// If the tab isn't supposed to be displayed then
				// don't add a tab item for it.
				// If the tab item for it has already been added
				// to a tab group, do not execute the following.
				if ((tab.IsFormVisible  && tab.TabGroup == null) )
				{
					// This method inserts the tab to the approriate location
					// in its respective tabGroup. Notification events are raised at
					// this point.
					AddTabToTabGroup ( tab );
				}
			}
		}
		
		#endregion // CreateTabsForForms

		#region RemoveEmptyTabGroups

		private void RemoveEmptyTabGroups ( )
		{
            if ( !HasTabGroups )
                return;

			bool suspended = false;

			try
			{
				bool processes = false;

				// Repeats until a full pass removes nothing. Removing an empty group can leave a
				// placeholder level with a single child, and collapsing that level can expose more
				// groups that can be removed.
				do
				{
					// Get the last group in the leaf nodes of this tree
					MdiTabGroup tmp = GetLastLeafTabGroup ( TabGroups );

					// walk backwards until we find a group with no tabs
					// at that point, remove the parent that makes that empty group the last child.
					while ( tmp != null )
					{
						if ( tmp.HasTabs == true )
						{
							tmp = tmp.PreviousLeafTabGroup;
						}
						else
						{
							// found the point in the tree where a group is empty
							// remove its parent node that has that empty node as
							// its only leaf node
							MdiTabGroup thisTabGroup = tmp;
							MdiTabGroup parentTabGroup = thisTabGroup.Parent;

							// Climbs to the highest ancestor that has no tabs anywhere below it,
							// so the whole empty subtree is removed at once instead of leaving
							// empty parents behind.
							while ( parentTabGroup != null )
							{
								if ( parentTabGroup.HasTabsResolved == true )
									break;

								thisTabGroup = parentTabGroup;
								parentTabGroup = parentTabGroup.Parent;
							}

							// Layout is suspended only when something is actually removed, and the
							// finally block resumes it on that same condition, so the calls always
							// stay paired.
							if (!suspended)
							{
								suspended = true;
								SuspendLayout();
							}

							processes = true;
							// The previous leaf is read before the removal, because once
							// thisTabGroup is detached from the tree its leaf links no longer lead
							// back into it.
							tmp = thisTabGroup.PreviousLeafTabGroup;
							RemoveEmptyTabGroup ( thisTabGroup );
						}
					}

					// Now since something was removed, we may be able to get rid of
					// additional TabGroups that are no longer needed
					processes = RemoveUnnecessaryGroupLevels();
				} while ( processes );
	
				// Selection and extents are rebalanced only after the tree has stopped changing,
				// so the space of the removed groups is spread across the survivors.
				if (suspended)
				{
					EnsureActiveTabIsSelected(true);
					InitializeTabGroupExtents( true );
				}
			}
			finally
			{
				if (suspended)
				{
					ResumeLayout( true );
				}
			}
		}

		#endregion // RemoveEmptyTabGroups

		#region RemoveEmptyTabGroup

		// A no-argument overload is provided so that the logic easier to read since
		// external users generally aren't requesting that the tab group be removed
		// while it still has child tab groups.
		private void RemoveEmptyTabGroup ( MdiTabGroup tabGroup ) {
			this.RemoveEmptyTabGroup ( tabGroup, false );
		}
		
		private void RemoveEmptyTabGroup ( MdiTabGroup tabGroup, bool isParentBeingRemoved )
		{
			if ( null == tabGroup )
				return;
			
			// remove any child tab groups too by calling this method 
			// recursively for each child and suppressing any calls
			// to TabGroupManager.RemoveUnusedTabGroups() as an optimization
			if ( tabGroup.HasTabGroups == true )
			{
				MdiTabGroup childTabGroup;

				MdiTabGroupsCollection.MdiTabGroupEnumerator enumerator = tabGroup.TabGroups.GetEnumerator();
				while ( enumerator.MoveNext() )
				{
					childTabGroup = (MdiTabGroup) enumerator.Current;

					RemoveEmptyTabGroup ( childTabGroup, true );
				}
			}

			// first, attempt to add this empty TabGroup's space to the preceeding
			// or subsequent matching TabGroup's so the overall space available
			// for other TabGroup's honors this one that's about to be removed.
			if ( false == isParentBeingRemoved && tabGroup.ParentCollection.Count > 1 )
			{
				MdiTabGroup adjacentTabGroup = this.TabGroupFromPosition ( tabGroup, MdiTabGroupPosition.Previous );

				// TabGroupFromPosition clamps to the bounds of the collection, so for the first
				// group Previous returns the group itself. That case is treated as "no previous".
				if ( adjacentTabGroup == null || adjacentTabGroup == tabGroup )
					adjacentTabGroup = this.TabGroupFromPosition ( tabGroup, MdiTabGroupPosition.Next );

				if ( adjacentTabGroup != null && adjacentTabGroup != tabGroup )
				{
					adjacentTabGroup.InitializeExtent( (int) ( tabGroup.ExtentForAdjustments + adjacentTabGroup.ExtentForAdjustments ) );
				}
			}

			tabGroup.ParentCollection.Remove ( tabGroup );
			tabGroup.InitializeTabbedMdiManager ( null );
			tabGroup.InitializeParentTabGroup ( null );

			RemoveTabGroupControl ( tabGroup );
			RemoveSplitterControl ( tabGroup );
			
			// trim other components that may no longer be required at this point
			// but suppress the call to TabGroupManager.RemoveUnusedTabGroups() if we are
			// going to recursively remove child TabGroups
			if ( false == isParentBeingRemoved )
			{
				// The unused-group cleanup runs only once, at the top of a recursive removal,
				// instead of once for every child.
				TabGroupManager.RemoveUnusedTabGroups();
			}
		}

		#endregion // RemoveEmptyTabGroup

		#region RemoveUnecessaryGroupLevels

		// removes unnecessary intervening group levels
		// so you don't end up with
		//
		//	Control
		//	 -> TG
		//	    -> TG
		//	       -> TG
		//	          -> Tab1
		//	          -> Tab2
		//
		// the schema generally should only contain one interval TabGroup
		// per level or orientation in certain circumstances. TabGroups
		// that only play the role of containing other TabGroup's are
		// purely structural overhead with no justification to display them.
		private bool RemoveUnnecessaryGroupLevels()
		{
			SuspendLayout();
			try
			{
				bool removedTopLevel = false;

				// first since we need to do something different for dealing with
				// the top-level TabGroupsCollection, check it for the singular
				// intervening TabGroup that is just acting as a placeholder
				// and needs to be removed
				if ( this.TabGroups.Count == 1 && this.TabGroups[ 0 ].HasTabGroups == true )
				{
					MdiTabGroup tabGroupToRemove = this.TabGroups[ 0 ];

					int childCount = tabGroupToRemove.TabGroups.Count;

					// work our way backwards instead of removing the head of the collection 
					// each time - this is intentional to avoid unnecessary
					// array resizing on the client array of the collection
					for ( int i = childCount - 1; i >= 0; i-- )
					{
						this.ReparentTabGroup ( tabGroupToRemove.TabGroups[ i ], null, 1 );
					}

					// get rid of this TabGroup and change our overall orientation
					tabGroupToRemove.InitializeExtent( 0 );
					this.Orientation = ( this.Orientation == Orientation.Horizontal ) ? Orientation.Vertical : Orientation.Horizontal;

					removedTopLevel = true;
				}

				// call an internal helper method which supports invoking
				// on child TabGroup's essentially turning this into a recursive
				// method at the child group levels.
				return RemoveUnnecessaryGroupLevelsHelper ( null ) || removedTopLevel;
			}
			finally
			{
				ResumeLayout( true );
			}
		}

		// the parent TabGroup we are using to reference the TabGroup's
		// collection that we are examining.
		//
		// The parameter _should_ be null when we are examining the TabGroup's
		// collection of the UltraTabbedMdiManager instance, but the paramater
		// can take on non-null Tab Groups to examine their TabGroupsCollecitons
		private bool RemoveUnnecessaryGroupLevelsHelper( MdiTabGroup parent )
		{
			// Collapses tabless groups that have exactly one child group. A leaf child simply
			// takes the parent's slot and extent. A non-leaf child's own children are lifted into
			// the parent's slot. In every other case the method recurses into the group.
			MdiTabGroupsCollection tabGroups = parent == null ? this.TabGroups : parent.TabGroups;
			int index = 0;
			bool removedGroup = false;

			// WALK THE LIST: can't use for loop and indexer since we're removing
			// items from the collection as we're processing it
			while ( index < tabGroups.Count )
			{
				// index is advanced before use. Inserting reparented groups at the advanced index
				// places them right after the group being collapsed, which then becomes empty and
				// is removed later.
				MdiTabGroup tabGroup = tabGroups[ index++ ];

				if ( false == tabGroup.HasTabs )
				{
					// check to see if this TabGroup is only acting to containt
					// child TabGroup objects. If there's a single child TG merge
					// it upward to its parent and discard this empty group
					if ( tabGroup.HasTabGroups == true && tabGroup.TabGroups.Count == 1 )
					{
						// if the child TabGroup is a leaf TabGroup, we can merge it
						// into its parent group without having to rearrange other groups
						if ( tabGroup.TabGroups[ 0 ].HasTabGroups == false )
						{
							MdiTabGroup childTabGroup = tabGroup.TabGroups[ 0 ];

							// remove the child from its parent
							this.ReparentTabGroup ( childTabGroup, parent, index );

							// gets its parent's old size for the time being until
							// other things are processed and removed in the recursive calls...
							childTabGroup.InitializeExtent( tabGroup.Extent );

							// Load the pre-maximized extent from the parent maximized
							// tab group.
							//
							if ( this.IsActiveTabGroupMaximized && null != this.MaximizedTabGroup )
								childTabGroup.CachePreMaximizedExtent( tabGroup.ExtentForAdjustments );
						}
						else
						{
							// it's more complicated than just merging the leaf group into its parent
							// need to de-reference a child level and put those child tabgroups
							// into a new child tabgroup
							int childCount = tabGroup.TabGroups [ 0 ].TabGroups.Count;
							// move all child TabGroup's from the child instance to just under its parent...
							// work our way backwards instead of removing the head of the collection 
							// each time - this is intentional to avoid unnecessary
							// array resizing on the client array of the collection
							for ( int i = childCount - 1; i >= 0; i-- )
							{
								MdiTabGroup sourceTabGroup = tabGroup.TabGroups[ 0 ].TabGroups [ i ];

								// if the child tab groups is removed because its parent is removed,
								// and the child tab group needs a splitter next to it then add the
								// splitter extent to the child tab group.
								bool reparentWithSpace = this.TabGroupManager.NeedsSplitter( tabGroup ) && 
									!this.TabGroupManager.NeedsSplitter( sourceTabGroup ) && ( i == childCount - 1 );

								// reparent the TabGroup to the old tabGroup's parent
								this.ReparentTabGroup ( sourceTabGroup, parent, index );

								if ( reparentWithSpace )
								{
									sourceTabGroup.InitializeExtent( (int) ( sourceTabGroup.Extent + this.SplitterWidth ) );

									// Take into account the fact that adding the splitter width in this manner
									// will effectively retain the space previously taken by the splitter in the
									// cached values
									if ( this.IsActiveTabGroupMaximized && null != this.MaximizedTabGroup )
										sourceTabGroup.CachePreMaximizedExtent( (int) ( sourceTabGroup.ExtentForAdjustments + SplitterWidth ) );
								}
							}
						}
					
						removedGroup = true;

						// set the size of the tabGroup we are deleting away
						// this is important becuase the adjacent TabGroup will
						// splice itself in and grab the space vacated by the 
						// removed TabGroup
						tabGroup.InitializeExtent( 0 );
					}
					else
					{
						if ( this.RemoveUnnecessaryGroupLevelsHelper ( tabGroup ) )
							removedGroup = true;
					}
				}
			}

			return removedGroup;
		}

		#endregion // RemoveUnnecessaryGroupLevels

		#region ReparentTabGroup

		// parent MdiTabGroup will be null when moving the TabGroup to the top level
		private void ReparentTabGroup ( MdiTabGroup groupToMove, MdiTabGroup newParent, int newIndex )
		{
			// remove from the current parent first
			if( groupToMove.ParentCollection != null )
				groupToMove.ParentCollection.Remove( groupToMove );

			// insert into the new parent at the appropriate position
			MdiTabGroupsCollection parentCollection = newParent == null ? this.TabGroups : newParent.TabGroups;
			parentCollection.Insert( newIndex, groupToMove );			
			groupToMove.InitializeParentTabGroup( newParent );
		}

		#endregion // ReparentTabGroup

		#region RepositionTabInTabGroup

		private void RepositionTabInTabGroup ( MdiTab tab, int newIndex ) 
		{ 
			// Repositions this tab within its existing parent TabGroup

			if ( null == tab )
				return;

			if ( null == tab.TabGroup )
				return;

            if ( tab.Index == newIndex )
                return;

			tab.TabGroup.Tabs.Reposition ( tab, newIndex );

            MdiTabGroupControl tabGroupControl = tab.TabGroup.Manager.GetTabGroupControl ( tab.TabGroup );
        
            if ( null != tabGroupControl )
                tabGroupControl.AccessibilityNotifyClientsInternal ( AccessibleEvents.Reorder, -1 );
		}

		#endregion // RepositionTabInTabGroup

		#region SplitTabGroup	

		/// <summary>
		/// Moves the <see cref="MdiTab"/> to the tab group that is on the left, right, top or bottom of the specified <see cref="MdiTabGroup"/>.
		/// </summary>
		/// <param name="tabToAdd"><see cref="MdiTab"/> to add to another tab group.</param>
		/// <param name="groupToSplit">The existing <see cref="MdiTabGroup"/> to split.</param>
		/// <param name="relation">Specifies the position relative to the provided MdiTabGroup to create the new tab group.</param>
		/// <param name="orientation">Orientation of the split.</param>
		private void SplitTabGroup ( MdiTab tabToAdd, MdiTabGroup groupToSplit, RelativePosition relation, Orientation orientation)
		{
			if ( false == tabToAdd.IsFormVisible )
				throw new System.InvalidOperationException( SR.GetString( "LE_V2_Exception_35" ) );

			if ( TabGroups.Count == 0 )
				throw new System.InvalidOperationException( SR.GetString( "LE_V2_Exception_46" ) );

			if ( !this.CanCreateNewGroup )
			{
				if ( tabToAdd.TabGroup == null || tabToAdd.TabGroup.Tabs.Count != 1 )
					throw new System.InvalidOperationException( SR.GetString( "LE_V2_Exception_47" ) );
			}

			// default index behavior of creating a tab group is to
			// insert it at the 0th position (left)
			int splitTabGroupIndex = (groupToSplit == null) ? 0 : groupToSplit.Index;

			// if we are to the right or bottom, adjust accordingly
			if ( relation == RelativePosition.After )
				++splitTabGroupIndex;

			// cache the existing orientation of these tabgroups
			Orientation existingOrientation = ( null == groupToSplit ) ? this.Orientation : groupToSplit.ParentOrientation;

			// We need to split the tab groups if the orientation of the existing tab 
			// group ( or this UltraTabbedMdiManager's orientation if groupToSplit is null )
			// differs from the requested orientation.
			bool splitTabGroups = ( existingOrientation != orientation );

			// Splitting the only top-level group across the other axis is done by flipping the
			// manager's orientation, which makes a new parent level unnecessary.
			if ( splitTabGroups && 1 == this.TabGroups.Count && groupToSplit == this.TabGroups[ 0 ] )
			{
				// If the only existing tab group is being split, then change this tabbed 
				// Mdi manager's orientation.
				//
				this.Orientation = orientation;

				// There is no need to split tabGroups and reparent leaf tabGroups
				splitTabGroups = false;
			}

			if ( null == groupToSplit && false == splitTabGroups )
			{
				splitTabGroups = false;

				// index info would be set already above (to 0 or 1), adjust to go to the end
				// of the collection if the splitTabGroupIndex indicates we should insert after
				if ( relation == RelativePosition.Before )
					splitTabGroupIndex = 0;
				else
					splitTabGroupIndex = this.TabGroups.Count;
			}
			else if ( true == splitTabGroups )
			{
				// When the target already holds child groups in the requested direction, the new
				// group is added as a sibling at the first or last end of those children instead
				// of adding another level.
				if ( null != groupToSplit && groupToSplit.HasTabGroups )
				{
					// this tabgroup already has child tabgroups in the requested
					// orientation, so insert the new tabgroup among them.
					splitTabGroups = false;

					// set the tabgroup that we referenced to split to the 0th
					// position INSTEAD of splitting here and then insert the new
					// tabGroup below it...
					if ( relation == RelativePosition.Before )
					{
						groupToSplit = groupToSplit.TabGroups[ 0 ];
						splitTabGroupIndex = 0;
					}
					else
					{
						// the only outside logic that is allowed to reference
						// a child within a tabgroup to be split would be
						// indexing from the end
						groupToSplit = groupToSplit.TabGroups[ groupToSplit.TabGroups.Count - 1 ];
						splitTabGroupIndex = groupToSplit.Index + 1;
					}
				}
				else
				{
					// if we are going to create a new tab group level below this one
					// we just add immediately after if we just need to create a new group
					// next to us
					splitTabGroupIndex = ( relation == RelativePosition.Before ) ? 0 : 1;
				}
			}
			// After checking for these special cases, now we do really split the groups and/or
			// insert new siblings

			// disable layout for the UltraMdiPanel and all associated controls - so we can base
			// our new position off the MdiClient size instead of indivdual TabGroup sizes which
			// will just get changed as a result of the split
			SuspendLayout();
			
			try
			{
				MdiTabGroup newTabGroup;
				MdiTabGroup newParentTabGroup = null;

				if ( splitTabGroups )
				{
					// the new parent group must inherit the exact overall space of
					// this existing tab group
					// cache the index first becuase it may change as a result
					// of removing and adding to collections...
					int parentIndex = ( null == groupToSplit ) ? 0 : groupToSplit.Index;
					int parentExtent = ( null == groupToSplit ) ? this.CommonMdiClientExtent : groupToSplit.ExtentForAdjustments;

					newParentTabGroup = CreateNewTabGroup( parentIndex, parentExtent, ( null == groupToSplit ) ? null : groupToSplit.Parent );
					
					// cache the value of the current extents
					if ( this.IsActiveTabGroupMaximized && null != this.MaximizedTabGroup )
						newParentTabGroup.CachePreMaximizedExtent( parentExtent );	
				
					// Change the orientation of the entire UltraTabbed Mdi manager if we are
					// splitting against the root level tab groups
					if (null == groupToSplit)
						Orientation = orientation;

					// Reparent all existing TabGroups to the new collection
					// work our way backwards instead of removing the head of the collection 
					// each time - this is intentional to avoid unnecessary
					// array resizing on the client array of the collection
					if ( null == groupToSplit )
					{
						// Top-level split: every group except index 0 is moved into the new
						// parent, from the last to the first, and each is inserted at the parent's
						// index.
						for ( int i = this.TabGroups.Count - 1; i >= 1; i-- )
						{
							MdiTabGroup thisTabGroup = this.TabGroups[ i ];

							if ( thisTabGroup != newParentTabGroup )
							{
								this.ReparentTabGroup( thisTabGroup, newParentTabGroup, newParentTabGroup.Index );
							}	
						}
					}
					else
					{
						// append the existing tab group to the end of the new parent's collection
						ReparentTabGroup( groupToSplit, newParentTabGroup, newParentTabGroup.TabGroups.Count );
					}

					// now create a placeholder TG as a child of the new parent with
					// a blank extent (which we will overwrite with sizes to balance
					// with the previously existing tabGroup(s)
					// we add this child after reparenting the other TabGroups - otherwise
					// the index would be off by one since we are splitting after the
					// current group
					newTabGroup = CreateNewTabGroup ( splitTabGroupIndex, 0, ( null == groupToSplit ) ? null : newParentTabGroup );
				}
				else if ( null == groupToSplit )
				{
					// If there is no tab group to split then simply create one.
					//
					newTabGroup = CreateNewTabGroup ( splitTabGroupIndex, 0, null );
				}
				else 
				{
					// it did not need any checks - it's direct sibling
					newTabGroup = CreateNewTabGroup ( splitTabGroupIndex, 0, groupToSplit.Parent );
				}

				int availableExtent = ( null == groupToSplit ) ? 0 : groupToSplit.ExtentForAdjustments;
				int tabGroupControlIndex = 0;

				MdiTabMovingEventArgs eMoveArgs = new MdiTabMovingEventArgs ( tabToAdd, newTabGroup, tabGroupControlIndex );
				InvokeEvent ( TabbedMdiEventIds.TabMoving, eMoveArgs );
		
				// If the move is cancelled, the new empty group is cleaned up with the usual
				// empty-group removal instead of being kept.
				if ( eMoveArgs.Cancel )
				{
					RemoveEmptyTabGroups();
					return;
				}

				// Now we need to update the sizes of the tab groups
				if ( null == groupToSplit )
				{	
					if ( splitTabGroups )
					{
						// Divide the available space between the two new groups now
						int newExtent = this.AvailableMdiClientExtent / this.CalculateTabGroupRowsColsHelper( null, this.Orientation );
						MdiTabGroupsCollection newParentTabGroups = new MdiTabGroupsCollection( new MdiTabGroup[] { newParentTabGroup, newTabGroup } );
						int[] extentInts = new int[] { this.AvailableMdiClientExtent - newExtent, newExtent };

						UpdateTabGroupExtentsHelper(newParentTabGroups, extentInts, true );
					}
					else
					{	
						// The count already includes the new group, so 1 is subtracted. This
						// relies on there being at least two rows or columns at that point,
						// otherwise the division is by zero.
						int newExtent = this.AvailableMdiClientExtent / ( this.CalculateTabGroupRowsColsHelper( null, this.Orientation ) - 1 );
						newTabGroup.InitializeExtent( newExtent );

						// re-initialize the other tab groups setting their extents accordingly
						InitializeTabGroupExtents( true );
					}
				}
				else if ( null == groupToSplit.Manager )
				{
					// This is the case when the tab group is not in a tabbed mdi manager.
					//
					MdiTabGroupsCollection tgc = new MdiTabGroupsCollection( new MdiTabGroup[] { newTabGroup } );
					int[] exts = new int[] { availableExtent };

					UpdateTabGroupExtentsHelper( tgc, exts, true );
				}
				else
				{
					// split the space of the existing tab group into halves
					int half = availableExtent / 2;
					MdiTabGroupsCollection tgc = new MdiTabGroupsCollection( new MdiTabGroup[] { groupToSplit, newTabGroup } );
					int[] exts = new int[] { availableExtent - half, half };

					UpdateTabGroupExtentsHelper( tgc, exts, true );
				}

				// finally, things are all setup properly...
				MoveTab ( tabToAdd, newTabGroup, tabGroupControlIndex, false /* These events are done outside of MoveTab */, false );
				MdiTabEventArgs eMoveArgsTabMoved = new MdiTabEventArgs( tabToAdd );
				InvokeEvent( TabbedMdiEventIds.TabMoved, eMoveArgsTabMoved );
			}
			finally
			{
				// don't forget to resume the layout!
				ResumeLayout( true );
			}
		}

		#endregion // SplitTabGroup

		#region GetMinimumTabGroupExtent

		// Returns the minimum extent of the tab group which is a splitter width for
		// each of the rows or columns it contains.
		private int GetMinimumTabGroupExtent( MdiTabGroup tabGroup )
		{
			int rowColCount = 1;

			if ( null != tabGroup && tabGroup.HasTabGroups )
				rowColCount = this.CalculateTabGroupRowsColsHelper( tabGroup, tabGroup.ParentOrientation );

			// For example, a group spanning 3 columns with a splitter width of 4 has a minimum
			// extent of 12.
			return this.SplitterWidth * rowColCount;
		}

		#endregion // GetMinimumTabGroupExtent

		#region UpdateTabGroupExtent

		// Extent needs to be set efficiently for drag resize operations, etc
		// so all children below must not update the child's extent, just reset the incoming
		// value
		internal void UpdateTabGroupExtent ( MdiTabGroup tabGroup, int newExtent ) 
		{ 
			// if we are initializing, the member variables have to be
			// set at a premptive state so that how the number of TabGroups is
			// calculated will come out right
			if ( base.IsUpdating == true )
			{
				// we must record this because the child TG size adjustment is going to
				// happen after we return in our initialization phase
				this.invokeTabGroupResized = true;

				// bypass all of the additional logic that will prevent
				// us from properly setting our container member variables 
				// in the middle of a new Batch initialization
				tabGroup.InitializeExtent( newExtent );

				return;
			}

            ++this.currentTabGroupExtentVersion;

            int tgIndex = tabGroup.Index;
            int tgCount = tabGroup.ParentCollection.Count;

			// if we are the only TabGroup at our level, take up all available space
			if ( tgCount == 1 )
			{
				int[] exts = new int[]{this.AvailableMdiClientExtent};
				MdiTabGroupsCollection tgc = new MdiTabGroupsCollection( new MdiTabGroup[] { tabGroup } );
                this.UpdateTabGroupExtentsHelper(tgc, exts, true);
			}
			else
			{
				int minExtent = GetMinimumTabGroupExtent( tabGroup );

				// the size must not be less than the minium amount
				if ( newExtent <= minExtent )
					newExtent = minExtent;

				int extentDelta = newExtent - tabGroup.ExtentForAdjustments;
				
				// if we're at the end, push ourselves back
				int tgIndexToModify = ( tgIndex == tgCount - 1 ) ? tgIndex - 1 : tgIndex + 1;
				
				MdiTabGroup tabGroupToModify = tabGroup.ParentCollection[ tgIndexToModify ];

				// verify that we haven't created a new tabGroup size below the minimum extent
				int currentExtentOfTabGroupToModify = tabGroupToModify.ExtentForAdjustments;
				int tgMinimumExtent = GetMinimumTabGroupExtent ( tabGroupToModify );
				
				// check if the new tab extent will violate the new extent of the
				// TabGroup that we are changing. Constraint the subsequent TG
				// to its minimum extent if required and make the parent
				// that directly decreases in size, make the same amount available
				// that was deducted from the child TabGroup
				int newExtentOfTabGroupToModify = currentExtentOfTabGroupToModify - extentDelta;

				// for instance, after we were done set the second TG to its minimum amount
				// we need to re-set the size of the first TG back to its old size after
				// enforcing the minimum 
				if ( newExtentOfTabGroupToModify <= tgMinimumExtent )
				{
					newExtent = newExtent + ( newExtentOfTabGroupToModify - tgMinimumExtent );
                    newExtentOfTabGroupToModify = tgMinimumExtent;
				}

				int[] newExtents =
				{
					newExtent,
					newExtentOfTabGroupToModify
				};
				MdiTabGroupsCollection tabGroups = new MdiTabGroupsCollection( new MdiTabGroup[] { tabGroup, tabGroupToModify } );

                this.UpdateTabGroupExtentsHelper(tabGroups, newExtents, true);
			}
		}
        
        /// <summary>
        /// Builds extent infos for the given groups, pairing groups and newExtents by position, so
        /// both must have the same count. Nested child groups are then spread over their parent's
        /// new extent, minus one splitter width when the parent needs a splitter. The version check
        /// in the second overload is what stops a stale resize from being applied.
        /// </summary>
        private bool UpdateTabGroupExtentsHelper( MdiTabGroupsCollection tabGroups, int[] newExtents, bool invokeEvents)
        {
            TabGroupExtentInfoCollection extentInfos = new TabGroupExtentInfoCollection(10);

            for (int i = 0; i < tabGroups.Count; ++i)
            {
                extentInfos.Add(tabGroups[i], newExtents[i]);
            }

			// Save of the extents in the pre-maximized cache if the specified 
			// tab group is maximized
			if ( this.IsActiveTabGroupMaximized && null != this.MaximizedTabGroup )
			{
				for ( int i = 0; i < tabGroups.Count; ++i )
				{
					tabGroups[i].CachePreMaximizedExtent( newExtents[i] );
				}
			}

			for ( int i = 0; i < tabGroups.Count; ++i )
            {
                TabGroupExtentInfo nextInfo = extentInfos[i];

                if ( !nextInfo.TabGroup.HasTabGroups )
                    continue;

				// The splitter width is taken off when the tab group needs a splitter.
				int childGroupsExtent = nextInfo.NewExtent;

				if ( this.TabGroupManager.NeedsSplitter( nextInfo.TabGroup ) )
					childGroupsExtent -= this.SplitterWidth;

				// Child groups are re-spread over the parent's extent, less the splitter, so each
				// level keeps adding up to its container.
				this.InitializeTabGroupExtentsHelper( extentInfos, nextInfo.TabGroup.TabGroups, this.CalculateCommonExtent(nextInfo.TabGroup.Parent), childGroupsExtent );
            }
                       
            return UpdateTabGroupExtentsHelper( extentInfos, invokeEvents );
        }
        
        private bool UpdateTabGroupExtentsHelper( TabGroupExtentInfoCollection extentInfos, bool invokeEvents )
        {        
            bool extentChanged = false;

            // first gauge whether any of our tabgroups are being resized
            // this isn't 100% precise becuase it doesn't check if the child
            // parents get resized.
            foreach ( TabGroupExtentInfo info in extentInfos )
            {
                if ( info.IsExtentDifferent )
                {
                    extentChanged = true;
                    break;
                }
            }

            // if nothing is changing, there is nothing to do
            if ( extentChanged == false )
                return false;

            // we are going to manually check the version number to verify equality
            // we can't use tabgroup.Extent becuase the tabgroup may have resized
            // itself already.
            int previousVersionNumber = this.currentTabGroupExtentVersion;
            
            bool cancel = false;

            if ( invokeEvents == true )
            {
                MdiTabGroupResizingEventArgs eventArgs = extentInfos.CreateTabGroupResizingArgs();
                this.InvokeEvent ( TabbedMdiEventIds.TabGroupResizing, eventArgs );
            
                cancel = eventArgs.Cancel;
            }

            // A change of version also counts as cancelled, and the method returns false without
            // applying any extent.
            if ( cancel == true || previousVersionNumber != this.currentTabGroupExtentVersion )
                return false;

            // disable painting to prevent both the splitter bars and tabgroups from redrawing
            // themselves several times
            SuspendLayout();

            // update the tab groups
            try
            {
                foreach ( TabGroupExtentInfo info in extentInfos )
                    info.TabGroup.InitializeExtent( info.NewExtent );

                // verify that all extents have once again been properly synchronized
                VerifyTabGroupExtents();
            }
            finally
            {
                ResumeLayout( true );
            }

            if ( invokeEvents == true )
            {
                MdiTabGroupResizedEventArgs eventArgs = new MdiTabGroupResizedEventArgs( this.tabGroups );

                this.InvokeEvent ( TabbedMdiEventIds.TabGroupResized, eventArgs );

            }

            return true;
        }

		#endregion // UpdateTabGroupExtent

		#region InitializeTabGroupExtents

		private void InitializeTabGroupExtents ( bool invokeResizeEvents )
		{
            this.InitializeTabGroupExtents(invokeResizeEvents, false);
        }
        
        private void InitializeTabGroupExtents(bool invokeResizeEvents, bool force)
        {		
			if ( this.suspendExtentInitialization )
				return;

            // Don't need to recalculate any sizes if there are no groups
            if ( HasTabGroups == false || IsInitializing == true )
                return;

            // Without force, the work is skipped when all levels already add up exactly to their
            // available extent.
            if ( false == force && AreTabGroupExtentsAllocated() )
                return;

            TabGroupExtentInfoCollection extentInfos = new TabGroupExtentInfoCollection();

            this.InitializeTabGroupExtentsHelper( extentInfos, this.TabGroups, AvailableMdiClientExtent, CommonMdiClientExtent );

            UpdateTabGroupExtentsHelper( extentInfos, invokeResizeEvents );
        }

		#endregion // InitializeTabGroupExtents

		#region VerifyTabGroupExtents

		// verify that the container control extent and the contained TabGroup extents
		// are in equilibrium
		private void VerifyTabGroupExtents( ) 
		{ 
			if ( AreTabGroupExtentsAllocated() )
				return;

			// if we detect weirdness between the two, just defer to the
			// extent initialization methodology...
			SuspendLayout();
			
			try
			{
				InitializeTabGroupExtents ( false );
			}
			finally
			{
				ResumeLayout( false );
			}
		}

		#endregion // VerifyTabGroupExtents

		#region AreTabGroupExtentsAllocated

		private bool AreTabGroupExtentsAllocated() 
		{
			return this.AreTabGroupExtentsAllocatedHelper( this.TabGroups, this.AvailableMdiClientExtent );
		}

		private bool AreTabGroupExtentsAllocatedHelper( MdiTabGroupsCollection tabGroups, int availableExtent ) 
		{ 
			int sum = 0;

			// first verify that the TabGroup's in this collection collecitively
			// equate to the entire extent. If they do not equate then perform another full
			// initialization.
			MdiTabGroupsCollection.MdiTabGroupEnumerator enumerator = tabGroups.GetEnumerator();

			while ( enumerator.MoveNext() )
			{
				MdiTabGroup nextTabGroup = (MdiTabGroup) enumerator.Current;

				sum += nextTabGroup.Extent;
			}

			// Each level must sum exactly to its available extent. Child levels are checked
			// against the parent's sizable extent.
			if ( availableExtent != sum )
				return false;


			// if the sum of the parent extents is okay, verify that
			// all child TabGroups are also correct
			enumerator = tabGroups.GetEnumerator();

			while ( enumerator.MoveNext() )
			{
				MdiTabGroup nextTabGroup = (MdiTabGroup) enumerator.Current;

				if ( nextTabGroup.HasTabGroups == true && this.AreTabGroupExtentsAllocatedHelper ( nextTabGroup.TabGroups, this.CalculateSizableExtent( nextTabGroup ) ) == false )
					return false;
			}

			return true;
		}

		#endregion // AreTabGroupExtentsAllocated

		#region CalculateTabGroupRowsColsHelper

        // Returns the number of rows or columns of tab groups in the specified orientation.
        private int CalculateTabGroupRowsColsHelper(MdiTabGroup tabGroup, Orientation orientation)
        {
            if (null != tabGroup && !tabGroup.HasTabGroups)
                return 1;

            MdiTabGroupsCollection tgc = null == tabGroup ? this.TabGroups : tabGroup.TabGroups;

            int n = 0;

            // Siblings in the same direction add their counts, and crossing groups contribute only
            // their largest count. For example, two columns, one of which is split into 3 rows,
            // counts 2 across and 3 down.
            foreach (MdiTabGroup tg in tgc)
            {
                //matches the orientation of this subgroup, then the child groups belong to this group
                if (tg.ParentOrientation == orientation)
                {
                    n += this.CalculateTabGroupRowsColsHelper(tg, orientation);
                }
                else
                {
                    n = Math.Max(n, this.CalculateTabGroupRowsColsHelper(tg, orientation));
                }
            }
            return n;
        }

		#endregion // CalculateTabGroupRowsColsHelper

		#region RefreshMaximizedTabGroupExtents

		private void RefreshMaximizedTabGroupExtents()
		{
			if ( null != this.MaximizedTabGroup && false == this.IsInitializing )
			{
				SuspendLayout();

                try
                {
                    // In the maximized state every nested group's extent is reset to -1, and
                    // allocation is then forced.
                    foreach ( MdiTabGroup tg in TabGroups.GetNestedTabGroups( false ) )
                        tg.InitializeExtent( -1 );

                    DirtyTabGroups( TabbedMdiPropertyIds.Extent );
                    
                    this.InitializeTabGroupExtents( false, true );
                }
                finally
                {
                    ResumeLayout( true );
                }
			}
		}

		#endregion // RefreshMaximizedTabGroupExtents

		#region CreateMdiTabs

		// creates MdiTab objects for the provided forms
		private MdiTab[] CreateMdiTabs( System.Collections.ICollection forms )
		{
			// Get the number of Forms that can be converted into MdiTabs
			if ( null == forms || forms.Count == 0 )
			{
				return null;
			}

			// Non-Form items are skipped. An input with no forms gives null rather than an empty
			// array.
			int cntForms = 0;
			foreach ( object thisForm in forms )
			{
				if ( thisForm is System.Windows.Forms.Form )
					cntForms ++;
			}

			// If not forms qualified, return null
			if ( cntForms == 0 )
			{
				return null;
			}

			// Add the candidate forms into a new array of MdiTabs to process
			MdiTab[] mdiTabs = new MdiTab[ cntForms ];

			cntForms = 0;

			foreach ( object thisObject in forms )
			{
				if ( thisObject is Form )
				{
					mdiTabs[ cntForms ] = CreateMdiTab ( thisObject as Form );
					cntForms ++;
				}
			}

			return mdiTabs;
		}

		#endregion // CreateMdiTabs

		#region GetBaseFont

		private Font GetBaseFont( MdiTabGroup tabGroup )
		{
			// The font is taken from the first source available: the group control, then the MDI
			// parent, then the MDI client, then the default control font.
			MdiTabGroupControl tgc = TabGroupControls[ tabGroup ] as MdiTabGroupControl;
			
			if ( null != tgc )
				return tgc.Font;
		
		    if ( null != this.MdiParent )
				return this.MdiParent.Font;		
			
			if ( null != this.mdiClient )
				return this.mdiClient.Font;

            return System.Windows.Forms.Control.DefaultFont;
		}

		#endregion // GetBaseFont

		#region InitializeMdiTabForms

		private void InitializeMdiTabForms( bool restore ) 
		{ 
			try
			{
				SuspendLayout();	
			
				this.InitializeMdiTabFormsHelper ( restore );
			}
			finally
			{
				ResumeLayout( false );
			}
		}

		private void InitializeMdiTabFormsHelper ( bool restore ) 
		{ 
			// Redraw is turned off while the forms' former settings are restored, and turned on
			// again afterwards.
			if ( restore ) // inverse initialization so that MDI child forms will have their former settings
			{
				// We need to suspend painting on the mdi client while restoring to prevent any
				// exceptions being raised.
				// 
				this.SetRedraw( false );

				foreach ( MdiTabGroup tabGroup in TabGroups.GetNestedTabGroups( true ) )
				{
					foreach ( MdiTab tab in tabGroup.Tabs )
					{
						if ( tab.IsCustomTab )
							tab.CustomMdiTab.IsMdiTab = false;

						tab.RestoreTabFormSettings();
					}
				}
	
				foreach ( MdiTab tab in HiddenTabs )
				{
					if ( tab.IsCustomTab )
						tab.CustomMdiTab.IsMdiTab = false;
					
					tab.RestoreTabFormSettings();
				}

				this.SetRedraw( true );
			}
			else // normal initialization so that MDI child forms will have the tabgroup parameters
			{
				foreach ( MdiTabGroup tabGroup in TabGroups.GetNestedTabGroups( true ) )
				{
					foreach ( MdiTab tab in tabGroup.Tabs )
                        this.InitializeTabFormSettings( tab );
				}

                foreach ( MdiTab tab in HiddenTabs)
				{
                    this.InitializeTabFormSettings( tab );
				}
			}
		}

		#endregion // InitializeMdiTabForms

        #region SynchronizeSplitterProperties

        private void SynchronizeSplitterProperties()
        {
            if (this.IsInitializing || !base.Enabled)
                return;

            foreach (MdiTabGroup tabGroup in TabGroups.GetNestedTabGroups(false))
            {
                SplitterBarControl splitter = this.SplitterControls[tabGroup] as SplitterBarControl;

                if (null != splitter)
                {
                    splitter.BorderStyle = this.SplitterBorderStyleResolved;
                    splitter.Orientation = tabGroup.ParentOrientation;
                    splitter.ResolveAppearanceCallback = this.SplitterAppearanceCallback;
                    // Splitters are disabled while a tab group is maximized.
                    splitter.Enabled = ( null == this.MaximizedTabGroup );
                }
            }
        }

        #endregion // SynchronizeSplitterProperties

		#region TabGroupFromPosition

		private MdiTabGroup TabGroupFromPosition ( MdiTabGroup tabGroup,
		                                           MdiTabGroupPosition relativePosition )
		{
			MdiTabGroup returnTabGroup = null;

			if ( true == HasTabGroups )
			{
				switch ( relativePosition )
				{
					case MdiTabGroupPosition.First:
						returnTabGroup = tabGroup.ParentCollection[0];
						break;
					case MdiTabGroupPosition.Last:
						returnTabGroup = tabGroup.ParentCollection[ tabGroup.ParentCollection.Count-1];
						break;
					case MdiTabGroupPosition.Next:
					case MdiTabGroupPosition.Previous:

						int oldLocation = 0;

						if ( null != tabGroup )
						{
							oldLocation = tabGroup.Index;
						}

						int newLocation;
											
						if ( MdiTabGroupPosition.Next == relativePosition )
						{
							newLocation = oldLocation + 1;
						}
						else
						{
							newLocation = oldLocation - 1;
						}

						// Fix the location if will be out of scope
						if ( newLocation < 0 )
						{
							newLocation = 0;
						}
						else if ( newLocation > tabGroup.ParentCollection.Count - 1)
						{
							newLocation = tabGroup.ParentCollection.Count - 1;
						}

						returnTabGroup = tabGroup.ParentCollection[ newLocation] ;

						break; 
				}
			}
			return returnTabGroup;
		}

		#endregion // TabGroupFromPosition

		#endregion // Private

		#endregion // Methods

    } // UltraTabbedMdiManager

	#endregion // UltraTabbedMdiManager

}
