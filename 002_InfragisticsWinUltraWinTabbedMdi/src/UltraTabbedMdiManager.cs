/*
 * Manages tab groups for a tabbed MDI layout. It maps group rectangles to screen space, shows the
 * reposition context menu after a drag, snaps a tab's form back to its group's bounds, defers MDI
 * client redraws, and turns property changes into dirty flags on the tab groups. Save raises
 * StoreTab for each tab, then serializes an ObjectStreamer that holds only non-default properties,
 * using a binary or SOAP formatter. Load reads that streamer back under suspended layout and
 * resets the component before applying each named entry. It then re-binds tabs to forms through
 * RestoreTab, sorts tabs between groups and the hidden list by form visibility, and re-caches the
 * active tab state.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing;
using System.Drawing.Design;
using System.IO;
using System.Reflection;
using System.Resources;

using System.Runtime.Serialization;				//hyperlink serialization and Base serialization
using System.Runtime.Serialization.Formatters;	//hyperlink serialization
using System.Runtime.Serialization.Formatters.Binary; //binary serialization
using System.Runtime.Serialization.Formatters.Soap; // The SoapFormatter for XML



using System.Windows.Forms;
using Infragistics.Shared;
using Infragistics.Shared.Serialization;
using Infragistics.Win;
using Infragistics.Win.Design;
using Infragistics.Win.UltraWinTabs;

using Hashtable = System.Collections.Hashtable;

using Appearance = Infragistics.Win.Appearance;
using Infragistics.Win.UltraWinTabbedMdi.Serialization;
using System.Diagnostics.CodeAnalysis;


using System.Runtime.CompilerServices;

namespace Infragistics.Win.UltraWinTabbedMdi
{
	#region UltraTabbedMdiManager

    public partial class UltraTabbedMdiManager :
        UltraComponentControlManagerBase,
        Infragistics.Shared.IUltraLicensedComponent,
        IImageListProvider,
        ISupportInitialize,
        Infragistics.Win.UltraWinTabs.ITabbedMdiManager
    { 
		#region Code for IUIController

		/// <summary>
		/// Converts a rectangle given in a tab group control's client coordinates to screen
		/// coordinates. When TabGroupControls holds no MdiTabGroupControl for the group, it returns
		/// Rectangle.Empty, so callers must test for an empty result rather than treat it as a real
		/// position.
		/// </summary>
		internal Rectangle RectangleToScreen( MdiTabGroup tabGroup, Rectangle clientRect )
		{
			MdiTabGroupControl tabGroupControl = this.TabGroupControls[ tabGroup ] as MdiTabGroupControl;
			return null != tabGroupControl
				? tabGroupControl.RectangleToScreen( clientRect )
				: Rectangle.Empty;
		}

		/// <summary>
		/// Fills the menu with the reposition items and records the tab in tabForContextMenu before
		/// raising InitializeContextMenu, so handlers see a built menu and can edit or cancel it.
		/// On cancel, or when the group has no control to anchor the menu to, the items are cleared
		/// and nothing is shown.
		/// </summary>
		[SuppressMessage("Microsoft.Portability", "CA1903:UseOnlyApiFromTargetedFramework", MessageId = "System.Windows.Forms.Menu.MenuItems")]
		internal void ShowDragDropContextMenu( MdiTab tab, Point screenPt )
		{ 
			this.InitializeTabContextMenu( tab, MdiTabContextMenu.Reposition );
			this.tabForContextMenu = tab;

			MdiTabGroup tabGroup = tab.TabGroup;
			MdiTabContextMenuEventArgs initArgs = new MdiTabContextMenuEventArgs( this, tab, this.TabContextMenu, MdiTabContextMenu.Reposition );
			this.InvokeEvent( TabbedMdiEventIds.InitializeContextMenu, initArgs );

			if ( initArgs.Cancel )
			{	
				this.TabContextMenu.MenuItems.Clear( );
				return;
			}

            System.Windows.Forms.Control tabGroupControl = this.TabGroupControls[ tabGroup ] as System.Windows.Forms.Control;

            if ( null == tabGroupControl )
			{
				this.TabContextMenu.MenuItems.Clear( );
				return;
			}

			// The menu's Show takes a point in the anchor control's client coordinates, so the
			// screen point is converted against the tab group control first.
			Point ptClient = tabGroupControl.PointToClient( screenPt );
			// The flag is raised only while Show runs, and the finally block lowers it, so it is
			// false again afterwards even if Show throws.
			this.ignoreContextMenuPopup = true;
			try	
			{
				this.TabContextMenu.Show( tabGroupControl, ptClient );
			}
			finally
			{ 
				this.ignoreContextMenuPopup = false;
			}
		}

		#endregion // Code for IUIController

		#region Code for IFormUtilities

		/// <summary>
		/// The window state is normalized before any of the early exits below. A minimized or
		/// maximized form is therefore restored even when the bounds update is skipped because
		/// controls are being positioned, layout is suspended, the manager is updating or it is
		/// disabled.
		/// </summary>
		internal void ResetFormPosition( MdiTab tab)
		{
			// restore the form if it was minimized or maximized
			Form form = tab.Form;
			if			(tab.IsFormInitialized && form != null && form.WindowState != FormWindowState.Normal)
				form.WindowState = FormWindowState.Normal;

			if (this.PositioningControls || 
				this.IsLayoutSuspended || 
				this.IsUpdating ||
				!this.Enabled)
				return;

			// A missing form, or one that is disposed or being disposed, is left alone rather than
			// given new bounds.
			if (form == null ||
				form.IsDisposed ||
				form.Disposing)
				return;

			// A tab with no group, such as one not placed in any group, has no position to snap
			// to.
			MdiTabGroup tabGroup = tab.TabGroup;
			if ( null == tabGroup )
				return;

			// The rectangle comes from the tab group manager for the group, not from the tab
			// itself.
			form.Bounds = this.TabGroupManager.GetFormPosition( tabGroup );
		}

		#endregion // Code for IFormUtilities

		#region Code for MdiClientSubclasser

		/// <summary>
		/// Runs when the MDI client is created. It turns client redraw off and schedules a delayed
		/// redraw. While a delayed redraw is already pending it returns at once, so redraw is not
		/// disabled and scheduled a second time for the same pending redraw.
		/// </summary>
		internal void MdiClientCreateNotification( )
		{
			if ( this.WaitingForDelayedRedraw )
				return;

			this.DisableMdiClientRedraw( );
			this.DelayedRedraw( );
		}

		#endregion // Code for MdiClientSubclasser

		#region DirtyTabGroups

		/// <summary>
		/// Maps the changed property to a tab-manager change type. It skips the work entirely when
		/// there are no tab groups to dirty.
		/// </summary>
		private void DirtyTabGroups( TabbedMdiPropertyIds property )
		{ 
			if ( !this.HasTabGroups )
				return;

			this.DirtyTabGroups( MdiTabGroup.GetTabChangeType ( property ) );			
		}

		/// <summary>
		/// Same as the overload above, but the PropChangeInfo also takes part in choosing the
		/// change type.
		/// </summary>
		private void DirtyTabGroups( TabbedMdiPropertyIds property, PropChangeInfo propChangeInfo )
		{ 
			if ( !this.HasTabGroups )
				return;

			this.DirtyTabGroups( MdiTabGroup.GetTabChangeType ( property, propChangeInfo ) );			
		}

		/// <summary>
		/// Applies one change type to the tab groups. A None change and a change during
		/// initialization are both ignored, so the load path does not re-lay out tab groups while
		/// the streamer is still being applied.
		/// </summary>
		private void DirtyTabGroups( MdiTabGroup.TabManagerChangeType changeType )
		{
			if ( MdiTabGroup.TabManagerChangeType.None == changeType )
				return;

			if ( this.IsInitializing )
				return;

			bool isSuspended = this.IsLayoutSuspended;

			// Layout is suspended around the loop so that dirtying several groups ends in one
			// resume. The resume sits in finally, so an exception from DirtyTabManager does not
			// leave layout suspended.
			this.SuspendLayout( );

			try
			{
				// We don't have to call it on all nested groups. Calling it
				// on top level groups should be enough as other groups will be dirtied while
				// passing through DirtyTabManager of non-leaf tab groups.
				//
				foreach ( MdiTabGroup tabGroup in this.TabGroups.GetNestedTabGroups( false ) )
					tabGroup.DirtyTabManager( changeType );
			}
			finally
			{
				// Controls are repositioned on resume only when the change touches metrics or tab
				// collection membership. A change type with neither the AllMetrics bits nor the
				// Collection bit resumes layout without repositioning.
				bool positionCtls = 0 != ( changeType & MdiTabGroup.TabManagerChangeType.AllMetrics ) ||
					0 != ( changeType & MdiTabGroup.TabManagerChangeType.Collection );

				this.ResumeLayout( positionCtls );
			}
		}

		#endregion // DirtyTabGroups

		#region Save/Load/CreateFormatter/Binder/CreateObjectStreamer/InitializeFrom

		// Load alters the state of the tab manager, and that could cause problems 
		// when using visual inheritance etc... By minding IsInitializing and thus all 
		// the subordinates by this.TabGroupManager, the methods will be safe.
		//
		private void Save( Stream stream, bool xml )
		{
			// A null stream throws before any StoreTab event is raised. The exception's parameter
			// name and message both come from resource strings.
			if ( null == stream )
				throw new ArgumentNullException( SR.GetString( null, "LE_V2_Exception_39" ), SR.GetString( null, "LE_V2_Exception_40" ) );

			// StoreTab is raised for every tab in every group, nested ones included, and then for
			// every hidden tab. This happens before CreateObjectStreamer reads the state, so
			// whatever handlers change on the tabs is already in place when it is written.
			if ( this.HasMdiTabs )
			{
				// A single args object is reused and re-initialized for each tab, so a handler
				// that keeps a reference to it will see it change with the next tab.
				StoreTabEventArgs eventArgs = new StoreTabEventArgs( null );

				// Invoke StoreTab event for all the tabs.
				// 
				foreach ( MdiTabGroup tabGroup in this.TabGroups.GetNestedTabGroups( true ) )
				{
					foreach ( MdiTab tab in tabGroup.Tabs )
					{
						eventArgs.Initialize( tab );
						this.InvokeEvent( TabbedMdiEventIds.StoreTab, eventArgs );
					}
				}

				// Invoke StoreTab for the hidden tabs as well.
				// 
				foreach ( MdiTab tab in this.HiddenTabs )
				{
					eventArgs.Initialize( tab );
					this.InvokeEvent( TabbedMdiEventIds.StoreTab, eventArgs );
				}
			}

			// The formatter writes the ObjectStreamer rather than the manager itself. Its
			// dictionary holds only the entries chosen in CreateObjectStreamer.
			IFormatter formatter = this.CreateFormatter( xml );
			ObjectStreamer streamer = this.CreateObjectStreamer( );
			formatter.Serialize( stream, streamer );
		}

		/// <summary>
		/// Returns a SoapFormatter when xml is true and a BinaryFormatter otherwise. Save and Load
		/// both come through here, so a stream must be loaded with the same xml flag it was saved
		/// with. The Simple assembly style does not require the reading assembly's version to match
		/// the writing one's.
		/// </summary>
		private IFormatter CreateFormatter( bool xml )
		{
			if ( xml )
			{
                SoapFormatter xmlFormatter = new SoapFormatter();
                xmlFormatter.AssemblyFormat = FormatterAssemblyStyle.Simple;
				return xmlFormatter;
			}
			else
			{
                BinaryFormatter binaryFormatter = new BinaryFormatter();
                binaryFormatter.AssemblyFormat = FormatterAssemblyStyle.Simple;
				return binaryFormatter;
			}
		}

		private void Load( Stream stream, bool xml )
		{
			if ( null == stream )
				throw new ArgumentNullException( SR.GetString( null, "LE_V2_Exception_39" ), SR.GetString( null, "LE_V2_Exception_40" ) );

			IFormatter formatter = this.CreateFormatter( xml );

			// The custom Binder is attached to the formatter only for loading, where it takes part
			// in resolving the types named in the stream.
			formatter.Binder = new Infragistics.Win.UltraWinTabbedMdi.Serialization.Binder( );

			ObjectStreamer streamer;
			// The root object is cast with as, so a root of some other type gives null here
			// instead of an InvalidCastException at this point.
			streamer = formatter.Deserialize( stream ) as ObjectStreamer;

			// Layout is suspended on the MDI parent, the MDI client and the manager for the whole
			// reload. The parent and client are resumed without performing layout; only the
			// manager's final ResumeLayout(true) lays things out once at the end.
			try
			{
				// Wrap in SuspendLayout blocks.
				//
				if ( null != this.MdiParent )
					this.MdiParent.SuspendLayout( );

				if ( null != this.mdiClient )
					this.mdiClient.SuspendLayout( );

				this.SuspendLayout( );

				this.LoadHelper( streamer );
			}
			finally
			{
				if ( null != this.MdiParent )
					this.MdiParent.ResumeLayout( false );

				if ( null != this.mdiClient )
					this.mdiClient.ResumeLayout( false );

				this.ResumeLayout( true );
			}
		}

		/// <summary>
		/// Tears down the current tabs and forms, then applies the streamer with isInitializing
		/// set. The finally block clears the flag even if InitializeFrom throws, for example on the
		/// assembly-name check.
		/// </summary>
		private void LoadHelper( ObjectStreamer streamer )
		{
			try
			{
				// Release the tabs.
				// 
				this.ReleaseMdiTabsAndForms( );

				this.isInitializing = true;

				this.InitializeFrom( streamer );
			}
			finally
			{
				this.isInitializing = false;
			}

			// Re-init the tab groups metrics after deserialization is completed.
			this.TabGroupManager.DirtyAllTabGroups( );
			// ResetComponent and the deserialized collections replaced the old tab groups and
			// tabs, so these cached references are cleared rather than left pointing at objects
			// that are no longer in the collections.
			this.lastActiveTabGroup = null;
			this.cachedActiveTab = null;
			this.lastActivatedTab = null;
            this.maximizedTabGroup = null;

			// Without an MDI parent there are no child forms to attach, so the freshly
			// deserialized tabs are released again. With a parent, they are matched to its forms.
			if ( null == this.MdiParent )	
				this.ReleaseMdiTabsAndForms( );
			else
				this.InitializeDeserializedTabs( );

			// BorderStyle and BorderColor may have just been loaded, so the subclassed MDI
			// client's border is refreshed to match.
			if ( this.IsMdiClientSubclassed )
			{
				this.UpdateBorderStyle( );
				if ( null != mdiClientSubclasser )
					this.mdiClientSubclasser.BorderColorChanged( );
			}
		}
        
        /// <summary>
        /// Matches deserialized tabs to forms through RestoreTab, hidden tabs first and then group
        /// tabs. It then drops tabs that got no form and puts tabs with hidden forms into
        /// HiddenTabs and visible hidden tabs into groups. After removing empty groups, it creates
        /// tabs for MDI children that have none. The finally block always re-caches the active
        /// state and normalizes the groups, even if restoring throws.
        /// </summary>
        private void InitializeDeserializedTabs( )
		{
			try  
			{
				if (this.HasMdiTabs)
				{
					// Add back in the hidden tabs.
					// 
					if (this.HasHiddenTabs)
						this.RestoreTabs(this.HiddenTabs);
                    
					// Restore the tab groups along with the tabs in them.
					// Also make the last active tab group active if its serialized.
					// 
					this.RestoreTabGroups( );
                    
					// Release if the tabs' forms are null.
					// 
					if (this.HasTabGroups)
					{ 
						foreach (MdiTabGroup tabGroup in this.TabGroups.GetNestedTabGroups( true ) )
						{ 
							// Loop in reverse since tabs are removed in the loop.
							//
							for ( int i = tabGroup.Tabs.Count - 1; i >= 0; i-- )
							{
								MdiTab tab = tabGroup.Tabs[i];

								if (null == tab.Form)
								{
									// The owner is detached before removal, so a tab that never
									// got a form is no longer tied to this manager.
									tab.InitializeOwner(null);
									tabGroup.Tabs.RemoveAt(i);
								}
							}
						}
					}
                    
					// Release if the tabs' forms are null.
					// 
					if (this.HasHiddenTabs)
					{
						// Loop in reverse since tabs are removed in the loop.
						//
						for ( int i = this.HiddenTabs.Count - 1; i >= 0; i-- )
						{
							MdiTab tab = this.HiddenTabs[i];

							if (null == tab.Form)
							{
								tab.InitializeOwner(null);
								this.HiddenTabs.RemoveAt(i);
							}
						}
					}

					// At this point, any tabs that have forms that are not visible
					// should be put into the hidden tab collection. any tabs that
					// have forms that are visible should have tab groups associated
					// with them and exist in the tab groups collection
					if (this.HasTabGroups)
					{
						foreach ( MdiTabGroup tabGroup in this.TabGroups.GetNestedTabGroups( true ) )
						{
							// When removing tabs while iterating over the collection,
							// iterate in reverse order.
							//
							for ( int j = tabGroup.Tabs.Count - 1; j >= 0; j-- )
							{
								MdiTab tab = tabGroup.Tabs[j];

								if (!tab.IsFormVisible )
								{
									tabGroup.Tabs.RemoveAt( j );
                        
									// Need to initialize the tab owner explicitly. Add will not do it.
									//
									this.HiddenTabs.Add( tab );
									tab.InitializeOwner( this );
								}
							}
						}
					}

					if (this.HasHiddenTabs)
					{
						for ( int i = this.HiddenTabs.Count - 1; i >= 0; i-- )
						{
							MdiTab tab = this.HiddenTabs[i];

							if ( tab.IsFormVisible )
							{
								// A hidden tab whose form is visible is placed into a tab group
								// through AddTabToTabGroup.
								this.AddTabToTabGroup( tab );
							}
						}
					}

					// Moving tabs between groups and HiddenTabs above can leave groups with no
					// tabs; those are removed here.
					this.RemoveEmptyTabGroups( );
				}

				// Lastly, we should handle creating tabs for forms that are visible
				// in the mdip but had not tabs associated with them.
				// 
				if ( this.MdiParent.MdiChildren.Length > 0 )
				{
					ArrayList list = new ArrayList();
                    
					foreach (Form form in MdiParent.MdiChildren)
					{
						MdiTab tab = this.GetTabFromForm( form, false, false, false );

						if ( null == tab )
							list.Add( form );
					}

					if (list.Count > 0)
						this.CreateTabsForForms((Form[])list.ToArray( typeof( Form ) ));
				}
			}
			finally
			{
				// The active tab group and both cached tab fields are set from the current
				// ActiveTab. A maximized state is re-applied to the active tab's group, or to null
				// when there is no active tab. Metrics are then dirtied, extents recomputed, and
				// each group is made to have a selected tab.
				this.CacheLastActiveTabGroup( );
				this.cachedActiveTab = this.ActiveTab;
				this.lastActivatedTab = this.cachedActiveTab;

				if ( this.IsActiveTabGroupMaximized )
					MaximizeTabGroup( null != this.lastActivatedTab ? this.lastActivatedTab.TabGroup : null, false );

				this.DirtyTabGroups( MdiTabGroup.TabManagerChangeType.AllMetrics );
				this.InitializeTabGroupExtents( true );

				// Make sure the tab groups are in good state.
				// 
				foreach ( MdiTabGroup tabGroup in this.TabGroups.GetNestedTabGroups( true ) )
					this.EnsureTabIsSelected( tabGroup, false );
			}
		}

		/// <summary>
		/// With no top-level groups there is nothing to restore. Otherwise the deserialized
		/// ActiveTabGroupIndex picks which top-level group is restored last.
		/// </summary>
		private void RestoreTabGroups( )
		{
			if ( 0 == this.TabGroups.Count )
				return;			
			
			this.RestoreTabGroups( this.TabGroups, this.serializedActiveTabGroupIndex );
		}

		/// <summary>
		/// Restores each group, holding the active one back until the end so that the Activate call
		/// for its selected tab comes after those of the other groups. For example, three groups
		/// with index 1 are restored in the order 0, 2, 1. An out-of-range index becomes -1, and
		/// then every group is restored in order with none held back.
		/// </summary>
		private void RestoreTabGroups( MdiTabGroupsCollection tabGroups, int serializedActiveTabGroupIndex )
		{
			// Restore the non-active tab groups first.
			// 
			int activeIndex = serializedActiveTabGroupIndex;
			int numTabGroups = tabGroups.Count;
			if ( activeIndex < 0 || activeIndex >= numTabGroups )
				activeIndex = -1;

			for ( int i = 0; i < numTabGroups; i++ )
			{
				if ( i != activeIndex )
					this.RestoreTabGroup( tabGroups[i] );
			}
			
			// Restore the active tab group last.
			// 
			if ( activeIndex >= 0 && activeIndex < tabGroups.Count )
				this.RestoreTabGroup( tabGroups[ activeIndex ] );
		}

		/// <summary>
		/// A group that has child groups only recurses, using its own serialized active index. For
		/// a leaf group, the tabs are bound to forms with restoringTabGroup set, and the flag is
		/// cleared in finally.
		/// </summary>
		private void RestoreTabGroup( MdiTabGroup tabGroup )
		{
			// If tab group has nested tab groups, then make sure the nested tab groups
			// are restored.
			// 
			if ( tabGroup.HasTabGroups )
			{
				this.RestoreTabGroups( tabGroup.TabGroups, tabGroup.SerializedActiveTabGroupIndex );
				return;
			}
			
			this.restoringTabGroup = true;
			try
			{
				MdiTab serializedSelectedTab	= tabGroup.SerializedSelectedTab;
				MdiTab serializedFirstDisplayedTab = tabGroup.SerializedFirstDisplayedTab;

				this.RestoreTabs( tabGroup.Tabs );

				// Need to make sure the serializedFirstDisplayedTab has not been removed from the Tab Group
				//
				if ( null != serializedFirstDisplayedTab && null != serializedFirstDisplayedTab.Form &&
					((ITabItem)serializedFirstDisplayedTab).Visible && tabGroup.Tabs.Contains( serializedFirstDisplayedTab ) )
					tabGroup.FirstDisplayedTab = serializedFirstDisplayedTab;

				if ( null != serializedSelectedTab && null != serializedSelectedTab.Form &&
					((ITabItem)serializedSelectedTab).Visible && tabGroup.Tabs.Contains( serializedSelectedTab ) )
					serializedSelectedTab.Activate( );
			}
			finally
			{
				this.restoringTabGroup = false;
			}
		}

		/// <summary>
		/// Applies a deserialized streamer to the manager. On first use it builds a name-to-case
		/// table in moXmlNames. Its keys must match the names CreateObjectStreamer writes, or those
		/// entries are silently skipped.
		/// </summary>
		private void InitializeFrom(ObjectStreamer streamer)
		{
			if ( null == moXmlNames )
			{
				Hashtable p = new Hashtable(60);

				p.Add("AllowHorizontalTabGroups", 0);
				p.Add("AllowVerticalTabGroups", 1);
				p.Add("Appearance", 2);
				p.Add("SplitterAppearance", 3);
				p.Add("Appearances", 4);
				p.Add("TabSettings", 5);
				p.Add("TabGroupSettings", 6);
				p.Add("TabGroups", 7);
				p.Add("ShowToolTips", 8);
				p.Add("UseMnemonics", 9);
				p.Add("Orientation", 10);
				p.Add("SplitterBorderStyle", 11);
				p.Add("MaxTabGroups", 12);
				p.Add("ImageSize", 13);
				p.Add("ImageTransparentColor", 14);
				p.Add("AlphaBlendMode", 15);
				p.Add("Enabled", 16);
				p.Add("FlatMode", 17);
				p.Add("SupportThemes", 18);
				p.Add("HiddenTabs", 19);
				p.Add("SplitterWidth", 20);
				p.Add("ActiveTabGroupIndex", 21);
				p.Add("BorderStyle", 22);
				p.Add("BorderColor", 23);
				p.Add("ViewStyle", 24);
				p.Add("AllowNestedTabGroups", 25);
				p.Add("MaximizedTabGroupDisplayStyle", 26);
				p.Add("IsActiveTabGroupMaximized", 27);
				p.Add("AllowMaximize", 28);

				moXmlNames = p;
			}

			// Do not load deserialize this object if the streamer does not
			// belong to an object from this assembly.
			// 
            if (streamer.AssemblyName == null || streamer.AssemblyName.IndexOf("Infragistics.Win.UltraWinTabbedMdi") < 0)
                throw new System.InvalidCastException(SR.GetString(null, "LE_V2_Exception_41"));

			// Clear all collections before deserialization occurs
			//
			this.ResetComponent(true);

			#region InitializeFrom 

			IDictionaryEnumerator e = streamer.Dictionary.GetEnumerator();
			while (e.MoveNext())
			{
				DictionaryEntry		entry	= (DictionaryEntry)e.Current;
			
				// Dictionary values that are not SerializationEntry, entries with no name and
				// names missing from the table (where the Hashtable indexer returns null) are all
				// skipped.
				if (entry.Value is SerializationEntry)
				{
					SerializationEntry	se = (SerializationEntry)entry.Value;

					string name = se.Name;
					if ( null == name )
						continue;

					object index = moXmlNames[ name ];
					if ( null == index )
						continue;

					switch( (int)index )
					{
						case 0:
							// AllowHorizontalTabGroups
							this.allowHorizontalTabGroups = 
								(bool) Utils.DeserializeProperty(se, typeof( bool ), this.allowHorizontalTabGroups); 
							break;
						case 1:
							// AllowVerticalTabGroups
							this.allowVerticalTabGroups = 
								(bool) Utils.DeserializeProperty(se, typeof( bool ), this.allowVerticalTabGroups); 
							break;
						// When a holder already exists, the loaded values are copied into it,
						// keeping the existing instance and its handler. Only when there is no
						// holder is the deserialized one adopted, and then its change handler is
						// hooked.
						case 2:
							// Appearance
							
							AppearanceHolder appearance = (Infragistics.Win.AppearanceHolder)
								Utils.DeserializeProperty(se, typeof( Infragistics.Win.AppearanceHolder ), this.appearanceHolder);

							if (this.appearanceHolder != null)
								this.appearanceHolder.InitializeFrom(appearance);
							else
							{
								this.appearanceHolder = appearance;
							
								if (this.appearanceHolder != null)
									this.appearanceHolder.SubObjectPropChanged += this.SubObjectPropChangeHandler;
							}
							break;
                        
						case 3:
							// SplitterAppearance
							Infragistics.Win.AppearanceHolder splitterApp = (Infragistics.Win.AppearanceHolder)
								Utils.DeserializeProperty(se, typeof( Infragistics.Win.AppearanceHolder ), 
								this.appearanceHolder);

							if (this.splitterAppearanceHolder != null)
								this.splitterAppearanceHolder.InitializeFrom(splitterApp);
							else
							{
								this.splitterAppearanceHolder = splitterApp;
							
								if (this.splitterAppearanceHolder != null)
									this.splitterAppearanceHolder.SubObjectPropChanged += this.SubObjectPropChangeHandler;
							}
							break;
						case 4:
							// Appearances

							if ( null != this.appearances )
							{
								this.appearances.SubObjectPropChanged -= this.SubObjectPropChangeHandler;
								this.appearances = null;
							}
                
							this.appearances = 
								(Infragistics.Win.AppearancesCollection) Utils.DeserializeProperty(
								se, typeof( Infragistics.Win.AppearancesCollection ), this.appearances);
                
							if (this.appearances != null)
							{
								this.appearances.Initialize( this );

								this.appearances.SubObjectPropChanged += this.SubObjectPropChangeHandler;
							}
							break;

						case 5:

							MdiTabSettings tabSettings = (Infragistics.Win.UltraWinTabbedMdi.MdiTabSettings)
								Utils.DeserializeProperty(se, typeof( Infragistics.Win.UltraWinTabbedMdi.MdiTabSettings ), 
								this.tabSettings);

							// A deserialized settings object that is adopted gets this manager as
							// its owner before its handler is hooked. An existing object instead
							// copies the values in.
							if (this.tabSettings == null)
							{
								this.tabSettings = tabSettings;
							
								if (this.tabSettings != null)
								{
									this.tabSettings.InitializeOwner( this );
									this.tabSettings.SubObjectPropChanged += this.SubObjectPropChangeHandler;
								}
							}
							else
								this.tabSettings.InitializeFrom( tabSettings );
							break;

						case 6:

							MdiTabGroupSettings tabGroupSettings = (Infragistics.Win.UltraWinTabbedMdi.MdiTabGroupSettings)
								Utils.DeserializeProperty(se, typeof(Infragistics.Win.UltraWinTabbedMdi.MdiTabGroupSettings), 
								this.tabGroupSettings);
              
							if ( this.tabGroupSettings == null)
							{
								this.tabGroupSettings = tabGroupSettings;
							
								if (this.tabGroupSettings != null)
								{
									this.tabGroupSettings.InitializeOwner( this );
									this.tabGroupSettings.SubObjectPropChanged += this.SubObjectPropChangeHandler;
								}
							}
							else
								this.tabGroupSettings.InitializeFrom( tabGroupSettings );
							break;
                        
						case 7:
							// TabGroups

							if ( null != this.tabGroups )
							{
								this.tabGroups.SubObjectPropChanged -= this.SubObjectPropChangeHandler;
								this.tabGroups = null;
							}
                
							this.tabGroups = 
								(Infragistics.Win.UltraWinTabbedMdi.MdiTabGroupsCollection) Utils.DeserializeProperty(se, 
								typeof( Infragistics.Win.UltraWinTabbedMdi.MdiTabGroupsCollection ), 
								this.tabGroups);
                
							if (this.tabGroups != null)
							{
								this.tabGroups.SubObjectPropChanged += this.SubObjectPropChangeHandler;

								// Each deserialized top-level group is given this manager. Nested
								// groups are not walked here.
								foreach( MdiTabGroup tabGroup in tabGroups )
									tabGroup.InitializeTabbedMdiManager( this );
							}
							break;
						case 8:

							this.showToolTips	= 
								(bool)Utils.DeserializeProperty( se, typeof( bool ), this.showToolTips);
							break;

						case 9:

							this.useMnemonics	= 
								(bool)Utils.DeserializeProperty( se, typeof( bool ), this.useMnemonics);
							break;

						case 10:

							this.orientation	= 
								(Orientation)Utils.DeserializeProperty( se, typeof( Orientation ), this.orientation);
							break;

						case 11:

							this.splitterBorderStyle	= 
								(UIElementBorderStyle)Utils.DeserializeProperty( se, typeof( UIElementBorderStyle ), this.splitterBorderStyle);
							break;

						case 12:

							this.maxTabGroups	= 
								(int)Utils.DeserializeProperty( se, typeof( int ), this.maxTabGroups );
							break;

						case 13:

							this.imageSize		= 
								(Size)Utils.DeserializeProperty( se, typeof( Size ), this.imageSize );
						break;

						case 14:

							this.imageTransparentColor = (Color)Utils.DeserializeProperty( se, typeof( Color ), this.imageTransparentColor );
							break;
							
						case 15:

							// These four properties are set through their public setters rather
							// than their fields, so whatever the setters do also runs during load.
							this.AlphaBlendMode = (AlphaBlendMode)Utils.DeserializeProperty( se, typeof( AlphaBlendMode ), this.AlphaBlendMode );
							break;

						case 16:

							this.Enabled = (bool)Utils.DeserializeProperty( se, typeof( bool ), this.Enabled );
							break;

						case 17:

							this.FlatMode = (bool)Utils.DeserializeProperty( se, typeof( bool ), this.FlatMode );
							break;

						case 18:

							this.SupportThemes = (bool)Utils.DeserializeProperty( se, typeof( bool ), this.SupportThemes );
							break;

						case 19:

							if ( null != this.hiddenTabs )
							{
								this.hiddenTabs.SubObjectPropChanged -= this.SubObjectPropChangeHandler;
								this.hiddenTabs = null;
							}

							this.hiddenTabs = 
								(Infragistics.Win.UltraWinTabbedMdi.HiddenMdiTabsCollection)Utils.DeserializeProperty(se,
								typeof( Infragistics.Win.UltraWinTabbedMdi.HiddenMdiTabsCollection ),
								this.hiddenTabs );
            
							if (this.hiddenTabs != null)
							{
								this.hiddenTabs.SubObjectPropChanged += this.SubObjectPropChangeHandler;

								// We must initialize the tabs that are being deserialized with
								// the mdi manager because if a tab is visible then it gets added 
								// by calling AddTabToTabGroup which doesn't initialize the tab 
								// with the manager. Another reason is that the serialized tab's 
								// tab manager is used to get the Form object.
								//
								foreach ( MdiTab tab in this.hiddenTabs )
									tab.InitializeOwner( this );
							}
							break;
						case 20:

							this.splitterWidth = (int) Utils.DeserializeProperty( 
								se, typeof( int ), this.SplitterWidth );
							break;

						case 21:

							// Kept only for RestoreTabGroups, which uses it to choose the
							// top-level group restored last. A value of -1 means no group is held
							// back.
							this.serializedActiveTabGroupIndex = (int)Utils.DeserializeProperty(
								se, typeof( int ), -1 );
							break;

						case 22:

							this.borderStyle = (MdiClientBorderStyle)Utils.DeserializeProperty( se, typeof( MdiClientBorderStyle ), this.borderStyle );
							break;
						case 23:

							this.borderColor = (Color)Utils.DeserializeProperty( se, typeof( Color ), Color.Empty );
							break;
						case 24:

							this.viewStyle = (ViewStyle)Utils.DeserializeProperty( se, typeof( ViewStyle ), ViewStyle.Standard );
							break;	
						case 25:						
							this.allowNestedTabGroups = (DefaultableBoolean)Utils.DeserializeProperty( se, typeof( DefaultableBoolean ), DefaultableBoolean.Default );
							break;
						case 26:						
							this.maximizedTabGroupDisplayStyle = (MaximizedMdiTabGroupDisplayStyle)Utils.DeserializeProperty( se, 
								typeof( MaximizedMdiTabGroupDisplayStyle ), MaximizedMdiTabGroupDisplayStyle.CompressUnmaximizedGroups );
							break;
						case 27:
							this.isActiveTabGroupMaximized = (bool)Utils.DeserializeProperty( se, typeof( bool ), false );
							break;		
						case 28:
							this.allowMaximize = (bool)Utils.DeserializeProperty( se, typeof( bool ), false );
							break;		
					}
				}
			}	

			#endregion //InitializeFrom

		}

		/// <summary>
		/// Builds the streamer that Save serializes and stamps it with the assembly name that
		/// InitializeFrom checks. Every key added here must match a name in the moXmlNames table. A
		/// property is written only when its ShouldSerialize method or an explicit default test
		/// says it differs from its default.
		/// </summary>
		private Infragistics.Shared.Serialization.ObjectStreamer CreateObjectStreamer()
		{
			Infragistics.Shared.Serialization.ObjectStreamer streamer;

            streamer = new ObjectStreamer("Infragistics.Win.UltraWinTabbedMdi", 25);

			IDictionary sd = streamer.Dictionary;

			#region Serialize 

            if (this.ShouldSerializeAllowHorizontalTabGroups())
				sd.Add("AllowHorizontalTabGroups", this.AllowHorizontalTabGroups);

            if (this.ShouldSerializeAllowVerticalTabGroups())
				sd.Add("AllowVerticalTabGroups", this.AllowVerticalTabGroups);

            if (this.ShouldSerializeAppearance())
				sd.Add("Appearance", appearanceHolder);

            if (this.ShouldSerializeSplitterAppearance())
				sd.Add("SplitterAppearance", this.splitterAppearanceHolder);

            if (this.ShouldSerializeAppearances())
				sd.Add("Appearances", this.Appearances);

            if (this.ShouldSerializeTabSettings())
				sd.Add("TabSettings", this.TabSettings);

            if (this.ShouldSerializeTabGroupSettings())
				sd.Add("TabGroupSettings", this.TabGroupSettings);

            if (this.ShouldSerializeTabGroups())
				sd.Add("TabGroups", this.TabGroups);

            if (this.ShouldSerializeShowToolTips())
				sd.Add("ShowToolTips", this.ShowToolTips);

            if (this.ShouldSerializeUseMnemonics())
				sd.Add("UseMnemonics", this.UseMnemonics);

            if (this.ShouldSerializeOrientation())
				sd.Add("Orientation", this.Orientation);

            if (this.ShouldSerializeSplitterBorderStyle())
				sd.Add("SplitterBorderStyle", this.SplitterBorderStyle);

            if (this.ShouldSerializeMaxTabGroups())
				sd.Add("MaxTabGroups", this.MaxTabGroups);

			if ( this.ShouldSerializeSplitterWidth( ) )
				sd.Add( "SplitterWidth", this.SplitterWidth );

			// Image attributes should be persisted even if the ImageList is not null because
			// if the tabs use image index rather than implicit index, then without persisting
			// these attributes, they will reset to default values and the images won't show
			// in the right place.
			// 
			if ( this.ShouldSerializeImageSize( ) )
				sd.Add( "ImageSize", this.ImageSize );

			if ( this.ShouldSerializeImageTransparentColor( ) )
				sd.Add( "ImageTransparentColor", this.ImageTransparentColor );

			// These properties have no ShouldSerialize check here, so each one is compared
			// directly with its default. AlphaBlendMode is written when not Disabled, Enabled and
			// SupportThemes only when false, and FlatMode only when true.
			if ( this.AlphaBlendMode != AlphaBlendMode.Disabled )
				sd.Add( "AlphaBlendMode", this.AlphaBlendMode );

			if ( !this.Enabled )
				sd.Add( "Enabled", this.Enabled );

			if ( this.FlatMode )
				sd.Add( "FlatMode", this.FlatMode );

			if ( !this.SupportThemes )
				sd.Add( "SupportThemes", this.SupportThemes );

			if ( this.HasHiddenTabs )
				sd.Add("HiddenTabs", this.HiddenTabs);
			
			// Need to keep track of which tab was last selected.
			//
			MdiTab selTab = this.ActiveTab;
			if ( null != selTab && null != selTab.TabGroup )
				sd.Add( "ActiveTabGroupIndex", this.GetTabGroupIndex( this.ActiveTab, null ) );

			if ( MdiClientBorderStyle.None != this.BorderStyle )
				sd.Add( "BorderStyle", this.BorderStyle );

			if ( !this.BorderColor.IsEmpty )
				sd.Add( "BorderColor", this.BorderColor );

			if ( this.ShouldSerializeViewStyle() )
				sd.Add( "ViewStyle", this.ViewStyle );		

			if ( this.ShouldSerializeAllowNestedTabGroups() )
				sd.Add( "AllowNestedTabGroups", this.AllowNestedTabGroups );

			if ( this.ShouldSerializeMaximizedTabGroupDisplayStyle() )
				sd.Add( "MaximizedTabGroupDisplayStyle", this.MaximizedTabGroupDisplayStyle );	

			if ( this.ShouldSerializeIsActiveTabGroupMaximized() )
				sd.Add( "IsActiveTabGroupMaximized", this.IsActiveTabGroupMaximized );	

			if ( this.ShouldSerializeAllowMaximize() )
				sd.Add( "AllowMaximize", this.AllowMaximize );	
			#endregion //Serialize

			return streamer;
		}

		/// <summary>
		/// Raises RestoreTab for each tab, even one without PersistedInfo. Tabs with PersistedInfo
		/// are offered a matching form, which handlers may replace. visibleTab is true only for a
		/// tab group's MdiTabsCollection and false for the hidden tabs. isRestoringTabs is set for
		/// the whole loop and cleared in finally.
		/// </summary>
		private void RestoreTabs( MdiTabsBaseCollection tabs )
		{		
			this.isRestoringTabs = true;
			try
			{
				bool visibleTab = tabs is MdiTabsCollection;
                
				foreach( MdiTab tab in tabs)
				{ 
					// Raise the event, pass the form as an arg.
					// Raise the event even if PersistedInfo is null.
					//
					RestoreTabEventArgs args = new RestoreTabEventArgs( tab, visibleTab );
					if ( null != tab.PersistedInfo )
						args.Form = this.FindMatchingForm( tab );

					// Do not clear the PersistedInfo here as we determine whether
					// we are restoring/deserializing a tab in the InitTab. 
					//
					this.InvokeEvent( TabbedMdiEventIds.RestoreTab, args );

					// When the chosen form is already held by another tab, that tab's MdiChild is
					// cleared before this tab takes the form. Form settings are then applied to
					// the tab that now owns it.
					if ( null != args.Form )
					{
						MdiTab t = this.GetTabFromForm( args.Form, false, false, false );
						if ( null != t )
							t.MdiChild = null;
						
						tab.MdiChild = args.Form;

						this.InitializeTabFormSettings( tab );
					}
				}
			}
			finally
			{
				this.isRestoringTabs = false;
			}
		}

		#endregion //Save/Load/CreateFormatter/Binder/CreateObjectStreamer/InitializeFrom

	}

	#endregion //UltraTabbedMdiManager

}
