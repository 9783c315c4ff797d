using System;
using System.Runtime.Serialization;
using System.Windows.Forms;
using Infragistics.Shared;

namespace Infragistics.Win.UltraWinTabbedMdi
{
	/// <summary>
	/// A group of tabs shown together in one area of the MDI client, or a group of child groups that splits its
	/// area the other way. Its extent is its size along the direction its collection is laid out in, its
	/// trailing splitter included.
	/// </summary>
	[Serializable]
	public class MdiTabGroup : ISerializable
	{
		#region TabManagerChangeType

		/// <summary>What a change means for the tabs that a group shows.</summary>
		[Flags]
		internal enum TabManagerChangeType
		{
			None = 0,
			Display = 1,
			FontMetrics = 2,
			ImageMetrics = 4,
			TabSizeMetrics = 8,
			AllMetrics = FontMetrics | ImageMetrics | TabSizeMetrics,
			Collection = 16,
		}

		/// <summary>What a change of the given property means for the tabs.</summary>
		internal static TabManagerChangeType GetTabChangeType( TabbedMdiPropertyIds property )
		{
			switch ( property )
			{
				case TabbedMdiPropertyIds.Tabs:
				case TabbedMdiPropertyIds.HiddenTabs:
				case TabbedMdiPropertyIds.TabGroups:
					return TabManagerChangeType.Collection;

				case TabbedMdiPropertyIds.Extent:
				case TabbedMdiPropertyIds.ImageList:
				case TabbedMdiPropertyIds.ImageSize:
				case TabbedMdiPropertyIds.ViewStyle:
				case TabbedMdiPropertyIds.UseMnemonics:
				case TabbedMdiPropertyIds.TabSettings:
				case TabbedMdiPropertyIds.TabGroupSettings:
				case TabbedMdiPropertyIds.Settings:
				case TabbedMdiPropertyIds.Text:
					return TabManagerChangeType.AllMetrics;

				case TabbedMdiPropertyIds.Appearance:
				case TabbedMdiPropertyIds.Appearances:
				case TabbedMdiPropertyIds.ImageTransparentColor:
				case TabbedMdiPropertyIds.AllowClose:
				case TabbedMdiPropertyIds.AllowDrag:
				case TabbedMdiPropertyIds.AllowDrop:
					return TabManagerChangeType.Display;
			}

			return TabManagerChangeType.None;
		}

		/// <summary>What a change of a sub object's property means: the innermost change that matters, else the property's own.</summary>
		internal static TabManagerChangeType GetTabChangeType( TabbedMdiPropertyIds property, PropChangeInfo propChangeInfo )
		{
			TabManagerChangeType changeType = TabManagerChangeType.None;

			for ( PropChangeInfo info = propChangeInfo; null != info; info = info.Trigger )
			{
				if ( info.PropId is TabbedMdiPropertyIds )
					changeType |= GetTabChangeType( (TabbedMdiPropertyIds)info.PropId );
			}

			return changeType | GetTabChangeType( property );
		}

		#endregion // TabManagerChangeType

		#region Members

		private MdiTabsCollection tabs;
		private MdiTabGroupsCollection tabGroups;
		private MdiTabGroupSettings settings;
		private int extent;

		[NonSerialized] private UltraTabbedMdiManager manager;
		[NonSerialized] private MdiTabGroup parent;
		[NonSerialized] private MdiTab selectedTab;
		[NonSerialized] private MdiTab firstDisplayedTab;
		[NonSerialized] private int preMaximizedExtent = -1;

		// Read from a saved layout: which tab was selected and shown first, and which child group was active.
		[NonSerialized] private int serializedSelectedTabIndex = -1;
		[NonSerialized] private int serializedFirstDisplayedTabIndex = -1;
		[NonSerialized] private int serializedActiveTabGroupIndex = -1;

		#endregion // Members

		#region Constructors

		public MdiTabGroup()
		{
		}

		protected MdiTabGroup( SerializationInfo info, StreamingContext context )
		{
			foreach ( SerializationEntry entry in info )
			{
				switch ( entry.Name )
				{
					case "Tabs":
						this.tabs = (MdiTabsCollection)entry.Value;
						break;
					case "TabGroups":
						this.tabGroups = (MdiTabGroupsCollection)entry.Value;
						break;
					case "Settings":
						this.settings = (MdiTabGroupSettings)entry.Value;
						break;
					case "Extent":
						this.extent = Convert.ToInt32( entry.Value );
						break;
					case "SelectedTabIndex":
						this.serializedSelectedTabIndex = Convert.ToInt32( entry.Value );
						break;
					case "FirstDisplayedTabIndex":
						this.serializedFirstDisplayedTabIndex = Convert.ToInt32( entry.Value );
						break;
					case "ActiveTabGroupIndex":
						this.serializedActiveTabGroupIndex = Convert.ToInt32( entry.Value );
						break;
				}
			}

			this.preMaximizedExtent = -1;
		}

		public virtual void GetObjectData( SerializationInfo info, StreamingContext context )
		{
			info.AddValue( "Extent", this.extent );

			if ( this.HasTabs )
			{
				info.AddValue( "Tabs", this.tabs );

				if ( null != this.selectedTab && this.tabs.Contains( this.selectedTab ) )
					info.AddValue( "SelectedTabIndex", this.tabs.IndexOf( this.selectedTab ) );

				if ( null != this.firstDisplayedTab && this.tabs.Contains( this.firstDisplayedTab ) )
					info.AddValue( "FirstDisplayedTabIndex", this.tabs.IndexOf( this.firstDisplayedTab ) );
			}

			if ( this.HasTabGroups )
			{
				info.AddValue( "TabGroups", this.tabGroups );

				if ( null != this.manager )
					info.AddValue( "ActiveTabGroupIndex", this.manager.GetTabGroupIndex( this.manager.ActiveTab, this ) );
			}

			if ( null != this.settings && this.settings.ShouldSerialize() )
				info.AddValue( "Settings", this.settings );
		}

		#endregion // Constructors

		#region Properties

		/// <summary>The tabs the group shows (empty for a group of groups).</summary>
		public MdiTabsCollection Tabs
		{
			get
			{
				if ( null == this.tabs )
					this.tabs = new MdiTabsCollection();

				return this.tabs;
			}
		}

		/// <summary>The child groups (empty for a group that shows tabs).</summary>
		public MdiTabGroupsCollection TabGroups
		{
			get
			{
				if ( null == this.tabGroups )
					this.tabGroups = new MdiTabGroupsCollection();

				return this.tabGroups;
			}
		}

		public bool HasTabs { get { return null != this.tabs && this.tabs.Count > 0; } }

		public bool HasTabGroups { get { return null != this.tabGroups && this.tabGroups.Count > 0; } }

		/// <summary>True when the group or any group below it holds a tab.</summary>
		public bool HasTabsResolved
		{
			get
			{
				if ( this.HasTabs )
					return true;

				if ( this.HasTabGroups )
				{
					foreach ( MdiTabGroup tabGroup in this.tabGroups )
					{
						if ( tabGroup.HasTabsResolved )
							return true;
					}
				}

				return false;
			}
		}

		public UltraTabbedMdiManager Manager { get { return this.manager; } }

		/// <summary>The group this one is a child of; null for a top group.</summary>
		public MdiTabGroup Parent { get { return this.parent; } }

		/// <summary>The collection the group is in: its parent's groups, or the manager's.</summary>
		public MdiTabGroupsCollection ParentCollection
		{
			get
			{
				if ( null != this.parent )
					return this.parent.TabGroups;

				return null != this.manager ? this.manager.TabGroups : null;
			}
		}

		/// <summary>The position of the group in its collection; -1 once it has been removed.</summary>
		public int Index
		{
			get
			{
				MdiTabGroupsCollection parentCollection = this.ParentCollection;
				return null != parentCollection ? parentCollection.IndexOf( this ) : -1;
			}
		}

		/// <summary>The direction the group's collection is laid out in: the manager's for top groups, and the other way at each level below.</summary>
		public Orientation ParentOrientation
		{
			get
			{
				if ( null != this.parent )
					return this.parent.ParentOrientation == Orientation.Horizontal ? Orientation.Vertical : Orientation.Horizontal;

				return null != this.manager ? this.manager.Orientation : Orientation.Vertical;
			}
		}

		/// <summary>The size of the group along its parent's orientation, its trailing splitter included.</summary>
		public int Extent { get { return this.extent; } }

		/// <summary>The extent to base a resize on: the one from before the active group was maximized, while it is.</summary>
		internal int ExtentForAdjustments
		{
			get
			{
				if ( null != this.manager && this.manager.IsActiveTabGroupMaximized && null != this.manager.MaximizedTabGroup
					&& this.preMaximizedExtent >= 0 )
					return this.preMaximizedExtent;

				return this.extent;
			}
		}

		/// <summary>The tab that shows its form in the group.</summary>
		public MdiTab SelectedTab
		{
			get { return this.selectedTab; }
			set
			{
				if ( this.selectedTab == value )
					return;

				this.selectedTab = value;
				this.DirtyTabManager( TabManagerChangeType.Display );
			}
		}

		/// <summary>The first tab the group's tab strip shows.</summary>
		public MdiTab FirstDisplayedTab
		{
			get { return this.firstDisplayedTab; }
			set
			{
				if ( this.firstDisplayedTab == value )
					return;

				this.firstDisplayedTab = value;
				this.DirtyTabManager( TabManagerChangeType.Display );
			}
		}

		internal MdiTab SerializedSelectedTab { get { return this.GetSerializedTab( this.serializedSelectedTabIndex ); } }

		internal MdiTab SerializedFirstDisplayedTab { get { return this.GetSerializedTab( this.serializedFirstDisplayedTabIndex ); } }

		internal int SerializedActiveTabGroupIndex { get { return this.serializedActiveTabGroupIndex; } }

		/// <summary>The group's own settings; what it leaves at default comes from the manager's TabGroupSettings.</summary>
		public MdiTabGroupSettings Settings
		{
			get
			{
				if ( null == this.settings )
					this.settings = new MdiTabGroupSettings();

				return this.settings;
			}
		}

		public MdiTabGroupSettingsResolved SettingsResolved
		{
			get { return new MdiTabGroupSettingsResolved( this.settings, null != this.manager ? this.manager.TabGroupSettings : null ); }
		}

		/// <summary>The group that shows tabs just before this one (for a group of groups: before its first such group).</summary>
		public MdiTabGroup PreviousLeafTabGroup
		{
			get
			{
				MdiTabGroup[] leaves = this.GetManagerLeafTabGroups();
				int index = null != leaves ? Array.IndexOf( leaves, this.FirstLeafTabGroup ) : -1;
				return index > 0 ? leaves[ index - 1 ] : null;
			}
		}

		/// <summary>The group that shows tabs just after this one (for a group of groups: after its last such group).</summary>
		public MdiTabGroup NextLeafTabGroup
		{
			get
			{
				MdiTabGroup[] leaves = this.GetManagerLeafTabGroups();
				int index = null != leaves ? Array.IndexOf( leaves, this.LastLeafTabGroup ) : -1;
				return index >= 0 && index < leaves.Length - 1 ? leaves[ index + 1 ] : null;
			}
		}

		private MdiTabGroup FirstLeafTabGroup
		{
			get { return this.HasTabGroups ? this.tabGroups[ 0 ].FirstLeafTabGroup : this; }
		}

		private MdiTabGroup LastLeafTabGroup
		{
			get { return this.HasTabGroups ? this.tabGroups[ this.tabGroups.Count - 1 ].LastLeafTabGroup : this; }
		}

		#endregion // Properties

		#region Methods

		private MdiTabGroup[] GetManagerLeafTabGroups()
		{
			if ( null == this.manager || this.Index < 0 )
				return null;

			return this.manager.TabGroups.GetNestedTabGroups( true );
		}

		private MdiTab GetSerializedTab( int index )
		{
			return index >= 0 && index < this.Tabs.Count ? this.tabs[ index ] : null;
		}

		/// <summary>Ties the group, its tabs and its child groups to a manager (null: releases them).</summary>
		internal void InitializeTabbedMdiManager( UltraTabbedMdiManager manager )
		{
			this.manager = manager;

			if ( null != manager && null != this.settings )
				this.settings.InitializeOwner( this );

			if ( this.HasTabs )
			{
				foreach ( MdiTab tab in this.tabs )
				{
					if ( null == tab.TabGroup || tab.TabGroup == this )
						tab.InitializeOwner( this );
				}
			}

			if ( this.HasTabGroups )
			{
				foreach ( MdiTabGroup tabGroup in this.tabGroups )
				{
					tabGroup.InitializeParentTabGroup( this );
					tabGroup.InitializeTabbedMdiManager( manager );
				}
			}
		}

		internal void InitializeParentTabGroup( MdiTabGroup parent )
		{
			this.parent = parent;
		}

		internal void InitializeExtent( int extent )
		{
			if ( this.extent == extent )
				return;

			this.extent = extent;
			this.DirtyTabManager( TabManagerChangeType.AllMetrics );
		}

		/// <summary>Keeps the extent the group is to get back when the active group is no longer maximized.</summary>
		internal void CachePreMaximizedExtent( int extent )
		{
			this.preMaximizedExtent = extent;
		}

		/// <summary>Tells the tab strip(s) of the group that what they show changed.</summary>
		internal void DirtyTabManager( TabManagerChangeType changeType )
		{
			if ( TabManagerChangeType.None == changeType || null == this.manager )
				return;

			if ( this.HasTabGroups )
			{
				foreach ( MdiTabGroup tabGroup in this.tabGroups )
					tabGroup.DirtyTabManager( changeType );

				return;
			}

			MdiTabGroupControl tabGroupControl = this.manager.GetTabGroupControl( this );
			if ( null != tabGroupControl )
				tabGroupControl.DirtyTabs( changeType );
		}

		#endregion // Methods
	}
}
