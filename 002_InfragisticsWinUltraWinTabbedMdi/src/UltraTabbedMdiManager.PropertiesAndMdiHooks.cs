using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Windows.Forms;

using Infragistics.Shared;
using Infragistics.Win;
using Infragistics.Win.UltraWinTabs;

namespace Infragistics.Win.UltraWinTabbedMdi
{
	/// <summary>
	/// The fourth piece of the manager: its state, properties, events, the creation and removal of tab groups
	/// and of their controls, the layout of the MDI client, and the handling of the MDI form's children.
	/// </summary>
	public partial class UltraTabbedMdiManager
	{
		#region Event keys

		private static readonly object EventInitializeContextMenu = new object();
		private static readonly object EventInitializeTab = new object();
		private static readonly object EventInitializeTabGroup = new object();
		private static readonly object EventRestoreTab = new object();
		private static readonly object EventStoreTab = new object();
		private static readonly object EventTabMoving = new object();
		private static readonly object EventTabMoved = new object();
		private static readonly object EventTabDisplaying = new object();
		private static readonly object EventTabDisplayed = new object();
		private static readonly object EventTabGroupResizing = new object();
		private static readonly object EventTabGroupResized = new object();
		private static readonly object EventActiveTabChanged = new object();

		#endregion // Event keys

		#region Members

		private Form mdiParent;
		private MdiClient mdiClient;
		private MdiClientSubclasser mdiClientSubclasser;
		private UltraLicense license;

		private MdiTabGroupsCollection tabGroups;
		private HiddenMdiTabsCollection hiddenTabs;
		private MdiTabSettings tabSettings;
		private MdiTabGroupSettings tabGroupSettings;
		private AppearanceHolder appearanceHolder;
		private AppearanceHolder splitterAppearanceHolder;
		private AppearancesCollection appearances;

		private bool allowHorizontalTabGroups = true;
		private bool allowVerticalTabGroups = true;
		private DefaultableBoolean allowNestedTabGroups = DefaultableBoolean.Default;
		private bool allowMaximize = false;
		private bool showToolTips = true;
		private bool useMnemonics = true;
		private Orientation orientation = Orientation.Vertical;
		private UIElementBorderStyle splitterBorderStyle = UIElementBorderStyle.Default;
		private int splitterWidth = DefaultSplitterWidth;
		private int maxTabGroups = 0;
		private ImageList imageList;
		private Size imageSize = DefaultImageSize;
		private Color imageTransparentColor = Color.Transparent;
		private MdiClientBorderStyle borderStyle = MdiClientBorderStyle.Solid;
		private Color borderColor = Color.Empty;
		private ViewStyle viewStyle = ViewStyle.Standard;
		private MaximizedMdiTabGroupDisplayStyle maximizedTabGroupDisplayStyle = MaximizedMdiTabGroupDisplayStyle.CompressUnmaximizedGroups;
		private bool isActiveTabGroupMaximized = false;
		private MdiTabGroup maximizedTabGroup;

		private bool isInitializing;
		private bool isRestoringTabs;
		private bool restoringTabGroup;
		private bool positioningControls;
		private bool suspendExtentInitialization;
		private bool invokeTabGroupResized;
		private bool hasUnmanagedCodeRights = true;
		private bool hookedIdle;
		private bool ignoreContextMenuPopup;
		private int suspendLayoutRequests;
		private int currentTabGroupExtentVersion;
		private int serializedActiveTabGroupIndex = -1;
		private IAsyncResult delayedRedraw;
		private Size lastMdiClientSize;

		private MdiTab cachedActiveTab;
		private MdiTab lastActivatedTab;
		private MdiTabGroup lastActiveTabGroup;
		private MdiTab tabForContextMenu;

		private Hashtable tabGroupControls = new Hashtable();
		private Hashtable splitterControls = new Hashtable();
		private MdiTabGroupManager tabGroupManager;
		private TabbedMdiEventManager eventManager;

		private ContextMenu tabContextMenu;
		private MenuItem[] menuItems;
		private EventHandler menuItemClickHandler;
		private EventHandler menuItemDisposedHandler;
		private Image newHorizontalGroupImage;
		private Image newVerticalGroupImage;

		private const int DefaultSplitterWidth = 4;
		private static readonly Size DefaultImageSize = new Size( 16, 16 );

		private static Hashtable moXmlNames;

		#endregion // Members

		#region Constructors

		public UltraTabbedMdiManager()
		{
		}

		public UltraTabbedMdiManager( IContainer container ) : this()
		{
			if ( null != container )
				container.Add( this );
		}

		#endregion // Constructors

		#region Public properties

		/// <summary>The MDI container form whose children the manager shows as tabs.</summary>
		[DefaultValue( null )]
		public Form MdiParent
		{
			get { return this.mdiParent; }
			set
			{
				if ( this.mdiParent == value )
					return;

				this.UnhookMdiParent();
				this.mdiParent = value;
				this.HookMdiParent();
			}
		}

		/// <summary>The top tab groups.</summary>
		[Browsable( false )]
		public MdiTabGroupsCollection TabGroups
		{
			get
			{
				if ( null == this.tabGroups )
				{
					this.tabGroups = new MdiTabGroupsCollection();
					this.tabGroups.SubObjectPropChanged += this.SubObjectPropChangeHandler;
				}

				return this.tabGroups;
			}
		}

		/// <summary>The tabs of MDI children that are not shown.</summary>
		[Browsable( false )]
		public HiddenMdiTabsCollection HiddenTabs
		{
			get
			{
				if ( null == this.hiddenTabs )
				{
					this.hiddenTabs = new HiddenMdiTabsCollection();
					this.hiddenTabs.SubObjectPropChanged += this.SubObjectPropChangeHandler;
				}

				return this.hiddenTabs;
			}
		}

		/// <summary>The tab of the active MDI child, when that tab shows in a tab group.</summary>
		[Browsable( false )]
		public MdiTab ActiveTab
		{
			get
			{
				Form activeForm = null != this.mdiParent ? this.mdiParent.ActiveMdiChild : null;
				if ( null == activeForm )
					return null;

				MdiTab tab = this.GetTabFromForm( activeForm );
				return null != tab && null != tab.TabGroup ? tab : null;
			}
		}

		/// <summary>Settings of all the tabs.</summary>
		public MdiTabSettings TabSettings
		{
			get
			{
				if ( null == this.tabSettings )
				{
					this.tabSettings = new MdiTabSettings();
					this.tabSettings.InitializeOwner( this );
					this.tabSettings.SubObjectPropChanged += this.SubObjectPropChangeHandler;
				}

				return this.tabSettings;
			}
		}

		/// <summary>Settings of all the tab groups.</summary>
		public MdiTabGroupSettings TabGroupSettings
		{
			get
			{
				if ( null == this.tabGroupSettings )
				{
					this.tabGroupSettings = new MdiTabGroupSettings();
					this.tabGroupSettings.InitializeOwner( this );
					this.tabGroupSettings.SubObjectPropChanged += this.SubObjectPropChangeHandler;
				}

				return this.tabGroupSettings;
			}
		}

		/// <summary>The named appearances of the manager.</summary>
		public AppearancesCollection Appearances
		{
			get
			{
				if ( null == this.appearances )
				{
					this.appearances = new AppearancesCollection();
					this.appearances.Initialize( this );
					this.appearances.SubObjectPropChanged += this.SubObjectPropChangeHandler;
				}

				return this.appearances;
			}
		}

		/// <summary>The direction the top tab groups are laid out in: Vertical puts them side by side.</summary>
		[DefaultValue( Orientation.Vertical )]
		public Orientation Orientation
		{
			get { return this.orientation; }
			set
			{
				if ( this.orientation == value )
					return;

				this.orientation = value;
				this.OnLayoutPropertyChanged( TabbedMdiPropertyIds.Orientation );
			}
		}

		[DefaultValue( ViewStyle.Standard )]
		public ViewStyle ViewStyle
		{
			get { return this.viewStyle; }
			set
			{
				if ( this.viewStyle == value )
					return;

				this.viewStyle = value;
				this.DirtyTabGroups( TabbedMdiPropertyIds.ViewStyle );
				this.NotifyPropChange( TabbedMdiPropertyIds.ViewStyle );
			}
		}

		/// <summary>Width of the splitter bars between tab groups.</summary>
		[DefaultValue( DefaultSplitterWidth )]
		public int SplitterWidth
		{
			get { return this.splitterWidth; }
			set
			{
				if ( value < 0 )
					throw new ArgumentOutOfRangeException( "value" );

				if ( this.splitterWidth == value )
					return;

				this.splitterWidth = value;
				this.OnLayoutPropertyChanged( TabbedMdiPropertyIds.SplitterWidth );
			}
		}

		[DefaultValue( UIElementBorderStyle.Default )]
		public UIElementBorderStyle SplitterBorderStyle
		{
			get { return this.splitterBorderStyle; }
			set
			{
				if ( this.splitterBorderStyle == value )
					return;

				this.splitterBorderStyle = value;
				this.SynchronizeSplitterProperties();
				this.RefreshSplitterIntersections();
				this.NotifyPropChange( TabbedMdiPropertyIds.SplitterBorderStyle );
			}
		}

		/// <summary>The most tab groups that may show at once; 0 for no limit.</summary>
		[DefaultValue( 0 )]
		public int MaxTabGroups
		{
			get { return this.maxTabGroups; }
			set
			{
				if ( value < 0 )
					throw new ArgumentOutOfRangeException( "value" );

				this.maxTabGroups = value;
				this.NotifyPropChange( TabbedMdiPropertyIds.MaxTabGroups );
			}
		}

		/// <summary>Whether tab groups may be stacked one above another.</summary>
		[DefaultValue( true )]
		public bool AllowHorizontalTabGroups
		{
			get { return this.allowHorizontalTabGroups; }
			set
			{
				this.allowHorizontalTabGroups = value;
				this.NotifyPropChange( TabbedMdiPropertyIds.AllowHorizontalTabGroups );
			}
		}

		/// <summary>Whether tab groups may be put side by side.</summary>
		[DefaultValue( true )]
		public bool AllowVerticalTabGroups
		{
			get { return this.allowVerticalTabGroups; }
			set
			{
				this.allowVerticalTabGroups = value;
				this.NotifyPropChange( TabbedMdiPropertyIds.AllowVerticalTabGroups );
			}
		}

		/// <summary>Whether a tab group may be split the other way than its collection (default: no).</summary>
		[DefaultValue( DefaultableBoolean.Default )]
		public DefaultableBoolean AllowNestedTabGroups
		{
			get { return this.allowNestedTabGroups; }
			set
			{
				this.allowNestedTabGroups = value;
				this.NotifyPropChange( TabbedMdiPropertyIds.AllowNestedTabGroups );
			}
		}

		/// <summary>Whether the tab context menu offers to maximize the active tab group.</summary>
		[DefaultValue( false )]
		public bool AllowMaximize
		{
			get { return this.allowMaximize; }
			set
			{
				this.allowMaximize = value;
				this.NotifyPropChange( TabbedMdiPropertyIds.AllowMaximize );
			}
		}

		[DefaultValue( true )]
		public bool ShowToolTips
		{
			get { return this.showToolTips; }
			set
			{
				this.showToolTips = value;
				this.NotifyPropChange( TabbedMdiPropertyIds.ShowToolTips );
			}
		}

		/// <summary>Whether an ampersand in a tab's text underlines the next letter.</summary>
		[DefaultValue( true )]
		public bool UseMnemonics
		{
			get { return this.useMnemonics; }
			set
			{
				if ( this.useMnemonics == value )
					return;

				this.useMnemonics = value;
				this.DirtyTabGroups( TabbedMdiPropertyIds.UseMnemonics );
				this.NotifyPropChange( TabbedMdiPropertyIds.UseMnemonics );
			}
		}

		[DefaultValue( null )]
		public ImageList ImageList
		{
			get { return this.imageList; }
			set
			{
				this.imageList = value;
				this.DirtyTabGroups( TabbedMdiPropertyIds.ImageList );
				this.NotifyPropChange( TabbedMdiPropertyIds.ImageList );
			}
		}

		public Size ImageSize
		{
			get { return this.imageSize; }
			set
			{
				this.imageSize = value;
				this.DirtyTabGroups( TabbedMdiPropertyIds.ImageSize );
				this.NotifyPropChange( TabbedMdiPropertyIds.ImageSize );
			}
		}

		public Color ImageTransparentColor
		{
			get { return this.imageTransparentColor; }
			set
			{
				this.imageTransparentColor = value;
				this.DirtyTabGroups( TabbedMdiPropertyIds.ImageTransparentColor );
				this.NotifyPropChange( TabbedMdiPropertyIds.ImageTransparentColor );
			}
		}

		/// <summary>The border drawn around the MDI client area.</summary>
		[DefaultValue( MdiClientBorderStyle.Solid )]
		public MdiClientBorderStyle BorderStyle
		{
			get { return this.borderStyle; }
			set
			{
				if ( this.borderStyle == value )
					return;

				this.borderStyle = value;
				this.UpdateBorderStyle();
				this.NotifyPropChange( TabbedMdiPropertyIds.BorderStyle );
			}
		}

		public Color BorderColor
		{
			get { return this.borderColor; }
			set
			{
				if ( this.borderColor == value )
					return;

				this.borderColor = value;
				if ( null != this.mdiClientSubclasser )
					this.mdiClientSubclasser.BorderColorChanged();

				this.NotifyPropChange( TabbedMdiPropertyIds.BorderColor );
			}
		}

		[DefaultValue( MaximizedMdiTabGroupDisplayStyle.CompressUnmaximizedGroups )]
		public MaximizedMdiTabGroupDisplayStyle MaximizedTabGroupDisplayStyle
		{
			get { return this.maximizedTabGroupDisplayStyle; }
			set
			{
				this.maximizedTabGroupDisplayStyle = value;
				this.RefreshMaximizedTabGroupExtents();
				this.NotifyPropChange( TabbedMdiPropertyIds.MaximizedTabGroupDisplayStyle );
			}
		}

		/// <summary>Whether the tab group of the active tab takes the MDI client area, the others shrunk.</summary>
		[DefaultValue( false )]
		public bool IsActiveTabGroupMaximized
		{
			get { return this.isActiveTabGroupMaximized; }
			set
			{
				if ( this.isActiveTabGroupMaximized == value )
					return;

				this.isActiveTabGroupMaximized = value;

				if ( !this.IsInitializing )
				{
					if ( value )
						this.MaximizeTabGroup( null != this.lastActiveTabGroup ? this.lastActiveTabGroup : this.GetLastLeafTabGroup( this.TabGroups ), true );
					else
						this.RestoreMaximizedTabGroup();
				}

				this.NotifyPropChange( TabbedMdiPropertyIds.IsActiveTabGroupMaximized );
			}
		}

		/// <summary>The tab group that is maximized, or null.</summary>
		[Browsable( false )]
		public MdiTabGroup MaximizedTabGroup
		{
			get { return this.maximizedTabGroup; }
		}

		/// <summary>Raises and tracks the manager's events.</summary>
		[Browsable( false )]
		public TabbedMdiEventManager EventManager
		{
			get
			{
				if ( null == this.eventManager )
					this.eventManager = new TabbedMdiEventManager();

				return this.eventManager;
			}
		}

		/// <summary>True when the manager has tab groups.</summary>
		[Browsable( false )]
		public bool HasTabGroups
		{
			get { return null != this.tabGroups && this.tabGroups.Count > 0; }
		}

		[Browsable( false )]
		public bool HasHiddenTabs
		{
			get { return null != this.hiddenTabs && this.hiddenTabs.Count > 0; }
		}

		/// <summary>True when the manager has any tab, shown or hidden.</summary>
		[Browsable( false )]
		public bool HasMdiTabs
		{
			get
			{
				if ( this.HasHiddenTabs )
					return true;

				if ( this.HasTabGroups )
				{
					foreach ( MdiTabGroup tabGroup in this.tabGroups.GetNestedTabGroups( true ) )
					{
						if ( tabGroup.HasTabs )
							return true;
					}
				}

				return false;
			}
		}

		#endregion // Public properties

		#region Internal properties

		internal bool IsInitializing { get { return this.isInitializing; } }

		internal bool IsRestoringTabs { get { return this.isRestoringTabs; } }

		internal bool IsLayoutSuspended { get { return this.suspendLayoutRequests > 0; } }

		internal bool PositioningControls { get { return this.positioningControls; } }

		internal bool IsMdiClientSubclassed { get { return null != this.mdiClientSubclasser; } }

		internal bool WaitingForDelayedRedraw { get { return null != this.delayedRedraw || this.hookedIdle; } }

		internal MdiTabGroupManager TabGroupManager
		{
			get
			{
				if ( null == this.tabGroupManager )
					this.tabGroupManager = new MdiTabGroupManager( this );

				return this.tabGroupManager;
			}
		}

		/// <summary>The tab strip control of each leaf tab group.</summary>
		internal Hashtable TabGroupControls { get { return this.tabGroupControls; } }

		/// <summary>The splitter bar of each tab group that has one.</summary>
		internal Hashtable SplitterControls { get { return this.splitterControls; } }

		internal Size MdiClientSize
		{
			get { return null != this.mdiClient ? this.mdiClient.ClientSize : Size.Empty; }
		}

		/// <summary>Size of the MDI client along the manager's orientation: what the top groups share.</summary>
		internal int AvailableMdiClientExtent
		{
			get
			{
				Size size = this.MdiClientSize;
				return this.orientation == Orientation.Vertical ? size.Width : size.Height;
			}
		}

		/// <summary>Size of the MDI client across the manager's orientation: what every top group spans.</summary>
		internal int CommonMdiClientExtent
		{
			get
			{
				Size size = this.MdiClientSize;
				return this.orientation == Orientation.Vertical ? size.Height : size.Width;
			}
		}

		private bool HasNestedTabGroups
		{
			get
			{
				if ( !this.HasTabGroups )
					return false;

				foreach ( MdiTabGroup tabGroup in this.tabGroups )
				{
					if ( tabGroup.HasTabGroups )
						return true;
				}

				return false;
			}
		}

		private bool AllowNestedTabGroupsResolved
		{
			get { return this.allowNestedTabGroups == DefaultableBoolean.True; }
		}

		/// <summary>True when one more tab group may be made.</summary>
		private bool CanCreateNewGroup
		{
			get { return this.maxTabGroups <= 0 || this.TabGroups.GetNestedTabGroups( true ).Length < this.maxTabGroups; }
		}

		private bool CanCreateHorizontalGroup
		{
			get { return this.allowHorizontalTabGroups && this.CanCreateGroup( Orientation.Horizontal ); }
		}

		private bool CanCreateVerticalGroup
		{
			get { return this.allowVerticalTabGroups && this.CanCreateGroup( Orientation.Vertical ); }
		}

		/// <summary>A group may be added in the orientation when the limit allows it, and the groups stay on one level unless nesting is allowed.</summary>
		private bool CanCreateGroup( Orientation orientation )
		{
			if ( !this.CanCreateNewGroup )
				return false;

			if ( this.AllowNestedTabGroupsResolved || this.orientation == orientation )
				return true;

			return this.TabGroups.Count <= 1 && !this.HasNestedTabGroups;
		}

		private UIElementBorderStyle SplitterBorderStyleResolved
		{
			get { return this.splitterBorderStyle == UIElementBorderStyle.Default ? UIElementBorderStyle.None : this.splitterBorderStyle; }
		}

		private SplitterBarControl.ResolveAppearanceHandler SplitterAppearanceCallback
		{
			get { return new SplitterBarControl.ResolveAppearanceHandler( this.ResolveSplitterAppearance ); }
		}

		/// <summary>The context menu of the tabs.</summary>
		internal ContextMenu TabContextMenu
		{
			get
			{
				if ( null == this.tabContextMenu )
				{
					this.tabContextMenu = new ContextMenu();
					this.tabContextMenu.Popup += new EventHandler( this.OnContextMenuPopup );
				}

				return this.tabContextMenu;
			}
		}

		private EventHandler MenuItemClickHandler
		{
			get
			{
				if ( null == this.menuItemClickHandler )
					this.menuItemClickHandler = new EventHandler( this.OnMenuItemClick );

				return this.menuItemClickHandler;
			}
		}

		private EventHandler MenuItemDisposedHandler
		{
			get
			{
				if ( null == this.menuItemDisposedHandler )
					this.menuItemDisposedHandler = new EventHandler( this.OnMenuItemDisposed );

				return this.menuItemDisposedHandler;
			}
		}

		/// <summary>The image of the menu item that adds a group below: two panes one above the other.</summary>
		private Image NewHorizontalGroupImage
		{
			get
			{
				if ( null == this.newHorizontalGroupImage )
					this.newHorizontalGroupImage = CreateSplitImage( Orientation.Horizontal );

				return this.newHorizontalGroupImage;
			}
		}

		/// <summary>The image of the menu item that adds a group beside: two panes side by side.</summary>
		private Image NewVerticalGroupImage
		{
			get
			{
				if ( null == this.newVerticalGroupImage )
					this.newVerticalGroupImage = CreateSplitImage( Orientation.Vertical );

				return this.newVerticalGroupImage;
			}
		}

		private Image NewVerticalGroupImageVS2005
		{
			get { return this.NewVerticalGroupImage; }
		}

		#endregion // Internal properties

		#region Events

		/// <summary>Raised before the layout is saved, once for each tab: set the tab's PersistedInfo there.</summary>
		public event StoreTabEventHandler StoreTab
		{
			add { this.Events.AddHandler( EventStoreTab, value ); }
			remove { this.Events.RemoveHandler( EventStoreTab, value ); }
		}

		public event MdiTabMovingEventHandler TabMoving
		{
			add { this.Events.AddHandler( EventTabMoving, value ); }
			remove { this.Events.RemoveHandler( EventTabMoving, value ); }
		}

		public event MdiTabEventHandler TabMoved
		{
			add { this.Events.AddHandler( EventTabMoved, value ); }
			remove { this.Events.RemoveHandler( EventTabMoved, value ); }
		}

		public event MdiTabEventHandler TabDisplaying
		{
			add { this.Events.AddHandler( EventTabDisplaying, value ); }
			remove { this.Events.RemoveHandler( EventTabDisplaying, value ); }
		}

		public event MdiTabEventHandler TabDisplayed
		{
			add { this.Events.AddHandler( EventTabDisplayed, value ); }
			remove { this.Events.RemoveHandler( EventTabDisplayed, value ); }
		}

		public event MdiTabGroupResizingEventHandler TabGroupResizing
		{
			add { this.Events.AddHandler( EventTabGroupResizing, value ); }
			remove { this.Events.RemoveHandler( EventTabGroupResizing, value ); }
		}

		public event MdiTabGroupResizedEventHandler TabGroupResized
		{
			add { this.Events.AddHandler( EventTabGroupResized, value ); }
			remove { this.Events.RemoveHandler( EventTabGroupResized, value ); }
		}

		/// <summary>Raised when another tab becomes the active tab (or none is); the event data is an MdiTabEventArgs.</summary>
		public event EventHandler ActiveTabChanged
		{
			add { this.Events.AddHandler( EventActiveTabChanged, value ); }
			remove { this.Events.RemoveHandler( EventActiveTabChanged, value ); }
		}

		/// <summary>Raises an event of the manager, keeping track that it is in progress.</summary>
		private void InvokeEvent( TabbedMdiEventIds id, EventArgs e )
		{
			this.EventManager.IncrementInProgress( id );
			try
			{
				switch ( id )
				{
					case TabbedMdiEventIds.InitializeTab:
						{
							MdiTabEventHandler handler = this.Events[ EventInitializeTab ] as MdiTabEventHandler;
							if ( null != handler ) handler( this, (MdiTabEventArgs)e );
						}
						break;
					case TabbedMdiEventIds.InitializeTabGroup:
						{
							MdiTabGroupEventHandler handler = this.Events[ EventInitializeTabGroup ] as MdiTabGroupEventHandler;
							if ( null != handler ) handler( this, (MdiTabGroupEventArgs)e );
						}
						break;
					case TabbedMdiEventIds.InitializeContextMenu:
						{
							MdiTabContextMenuEventHandler handler = this.Events[ EventInitializeContextMenu ] as MdiTabContextMenuEventHandler;
							if ( null != handler ) handler( this, (MdiTabContextMenuEventArgs)e );
						}
						break;
					case TabbedMdiEventIds.RestoreTab:
						{
							RestoreTabEventHandler handler = this.Events[ EventRestoreTab ] as RestoreTabEventHandler;
							if ( null != handler ) handler( this, (RestoreTabEventArgs)e );
						}
						break;
					case TabbedMdiEventIds.StoreTab:
						{
							StoreTabEventHandler handler = this.Events[ EventStoreTab ] as StoreTabEventHandler;
							if ( null != handler ) handler( this, (StoreTabEventArgs)e );
						}
						break;
					case TabbedMdiEventIds.TabMoving:
						{
							MdiTabMovingEventHandler handler = this.Events[ EventTabMoving ] as MdiTabMovingEventHandler;
							if ( null != handler ) handler( this, (MdiTabMovingEventArgs)e );
						}
						break;
					case TabbedMdiEventIds.TabMoved:
					case TabbedMdiEventIds.TabDisplaying:
					case TabbedMdiEventIds.TabDisplayed:
						{
							object key = id == TabbedMdiEventIds.TabMoved ? EventTabMoved
								: id == TabbedMdiEventIds.TabDisplaying ? EventTabDisplaying : EventTabDisplayed;
							MdiTabEventHandler handler = this.Events[ key ] as MdiTabEventHandler;
							if ( null != handler ) handler( this, (MdiTabEventArgs)e );
						}
						break;
					case TabbedMdiEventIds.TabGroupResizing:
						{
							MdiTabGroupResizingEventHandler handler = this.Events[ EventTabGroupResizing ] as MdiTabGroupResizingEventHandler;
							if ( null != handler ) handler( this, (MdiTabGroupResizingEventArgs)e );
						}
						break;
					case TabbedMdiEventIds.TabGroupResized:
						{
							MdiTabGroupResizedEventHandler handler = this.Events[ EventTabGroupResized ] as MdiTabGroupResizedEventHandler;
							if ( null != handler ) handler( this, (MdiTabGroupResizedEventArgs)e );
						}
						break;
					case TabbedMdiEventIds.ActiveTabChanged:
						{
							EventHandler handler = this.Events[ EventActiveTabChanged ] as EventHandler;
							if ( null != handler ) handler( this, e );
						}
						break;
				}
			}
			finally
			{
				this.EventManager.DecrementInProgress( id );
			}
		}

		#endregion // Events

		#region Public methods

		/// <summary>Moves a tab to the end of another tab group.</summary>
		public void MoveToGroup( MdiTab tab, MdiTabGroup tabGroup )
		{
			if ( null == tabGroup )
				throw new ArgumentNullException( "tabGroup" );

			this.MoveToGroup( tab, tabGroup, tabGroup.Tabs.Count );
		}

		/// <summary>Moves a tab to a position in another (or its own) tab group; false when a TabMoving handler cancelled it.</summary>
		public bool MoveToGroup( MdiTab tab, MdiTabGroup tabGroup, int index )
		{
			if ( null == tab )
				throw new ArgumentNullException( "tab" );

			if ( null == tabGroup )
				throw new ArgumentNullException( "tabGroup" );

			if ( tabGroup.Manager != this || tabGroup.HasTabGroups )
				throw new ArgumentException( null, "tabGroup" );

			return this.MoveTab( tab, tabGroup, index, true, true );
		}

		/// <summary>Moves a tab to a new tab group after its own, in the manager's orientation.</summary>
		public MdiTabGroup MoveToNewGroup( MdiTab tab )
		{
			if ( null == tab )
				throw new ArgumentNullException( "tab" );

			return this.MoveToNewGroup( tab, tab.TabGroup, RelativePosition.After, null != tab.TabGroup ? tab.TabGroup.ParentOrientation : this.orientation );
		}

		/// <summary>
		/// Moves a tab to a new tab group made before or after an existing one (null: at the start or end of the
		/// top groups), splitting in the given orientation. Returns the tab's group afterwards.
		/// </summary>
		public MdiTabGroup MoveToNewGroup( MdiTab tab, MdiTabGroup tabGroup, RelativePosition position, Orientation orientation )
		{
			if ( null == tab )
				throw new ArgumentNullException( "tab" );

			this.SplitTabGroup( tab, tabGroup, position, orientation );
			return tab.TabGroup;
		}

		/// <summary>Saves the tab layout (groups, their tabs and the manager's settings) to a stream as binary.</summary>
		public void SaveAsBinary( Stream stream )
		{
			this.Save( stream, false );
		}

		/// <summary>Saves the tab layout to a stream as XML.</summary>
		public void SaveAsXml( Stream stream )
		{
			this.Save( stream, true );
		}

		/// <summary>Loads a tab layout saved with SaveAsBinary; the RestoreTab event hands each tab its form.</summary>
		public void LoadFromBinary( Stream stream )
		{
			this.Load( stream, false );
		}

		/// <summary>Loads a tab layout saved with SaveAsXml.</summary>
		public void LoadFromXml( Stream stream )
		{
			this.Load( stream, true );
		}

		#endregion // Public methods

		#region ShouldSerialize and Reset

		protected bool ShouldSerializeAllowHorizontalTabGroups() { return !this.allowHorizontalTabGroups; }
		public void ResetAllowHorizontalTabGroups() { this.AllowHorizontalTabGroups = true; }

		protected bool ShouldSerializeAllowVerticalTabGroups() { return !this.allowVerticalTabGroups; }
		public void ResetAllowVerticalTabGroups() { this.AllowVerticalTabGroups = true; }

		protected bool ShouldSerializeAllowNestedTabGroups() { return this.allowNestedTabGroups != DefaultableBoolean.Default; }
		public void ResetAllowNestedTabGroups() { this.AllowNestedTabGroups = DefaultableBoolean.Default; }

		protected bool ShouldSerializeAllowMaximize() { return this.allowMaximize; }
		public void ResetAllowMaximize() { this.AllowMaximize = false; }

		protected bool ShouldSerializeAppearance() { return null != this.appearanceHolder; }
		public void ResetAppearance()
		{
			if ( null != this.appearanceHolder )
			{
				this.appearanceHolder.SubObjectPropChanged -= this.SubObjectPropChangeHandler;
				this.appearanceHolder = null;
				this.NotifyPropChange( TabbedMdiPropertyIds.Appearance );
			}
		}

		protected bool ShouldSerializeSplitterAppearance() { return null != this.splitterAppearanceHolder; }
		public void ResetSplitterAppearance()
		{
			if ( null != this.splitterAppearanceHolder )
			{
				this.splitterAppearanceHolder.SubObjectPropChanged -= this.SubObjectPropChangeHandler;
				this.splitterAppearanceHolder = null;
				this.NotifyPropChange( TabbedMdiPropertyIds.SplitterAppearance );
			}
		}

		protected bool ShouldSerializeAppearances() { return null != this.appearances && this.appearances.Count > 0; }
		public void ResetAppearances()
		{
			if ( null != this.appearances )
				this.appearances.Clear();
		}

		protected bool ShouldSerializeTabSettings() { return null != this.tabSettings && this.tabSettings.ShouldSerialize(); }
		public void ResetTabSettings()
		{
			if ( null != this.tabSettings )
				this.tabSettings.Reset();
		}

		protected bool ShouldSerializeTabGroupSettings() { return null != this.tabGroupSettings && this.tabGroupSettings.ShouldSerialize(); }
		public void ResetTabGroupSettings()
		{
			if ( null != this.tabGroupSettings )
				this.tabGroupSettings.Reset();
		}

		protected bool ShouldSerializeTabGroups() { return this.HasTabGroups; }

		/// <summary>Removes every tab group and its controls (the tabs in them are dropped with them).</summary>
		private void ResetTabGroups()
		{
			this.RemoveSplitterControls();
			this.RemoveTabGroupControls();

			if ( this.HasTabGroups )
			{
				foreach ( MdiTabGroup tabGroup in this.tabGroups )
					tabGroup.InitializeTabbedMdiManager( null );

				this.tabGroups.Clear();
			}

			this.lastActiveTabGroup = null;
			this.maximizedTabGroup = null;
			this.TabGroupManager.RemoveUnusedTabGroups();
		}

		protected bool ShouldSerializeShowToolTips() { return !this.showToolTips; }
		public void ResetShowToolTips() { this.ShowToolTips = true; }

		protected bool ShouldSerializeUseMnemonics() { return !this.useMnemonics; }
		public void ResetUseMnemonics() { this.UseMnemonics = true; }

		protected bool ShouldSerializeOrientation() { return this.orientation != Orientation.Vertical; }
		public void ResetOrientation() { this.Orientation = Orientation.Vertical; }

		protected bool ShouldSerializeSplitterBorderStyle() { return this.splitterBorderStyle != UIElementBorderStyle.Default; }
		public void ResetSplitterBorderStyle() { this.SplitterBorderStyle = UIElementBorderStyle.Default; }

		protected bool ShouldSerializeSplitterWidth() { return this.splitterWidth != DefaultSplitterWidth; }
		public void ResetSplitterWidth() { this.SplitterWidth = DefaultSplitterWidth; }

		protected bool ShouldSerializeMaxTabGroups() { return this.maxTabGroups != 0; }
		public void ResetMaxTabGroups() { this.MaxTabGroups = 0; }

		protected bool ShouldSerializeImageSize() { return this.imageSize != DefaultImageSize; }
		public void ResetImageSize() { this.ImageSize = DefaultImageSize; }

		protected bool ShouldSerializeImageTransparentColor() { return this.imageTransparentColor != Color.Transparent; }
		public void ResetImageTransparentColor() { this.ImageTransparentColor = Color.Transparent; }

		public void ResetImageList() { this.ImageList = null; }

		protected bool ShouldSerializeBorderColor() { return !this.borderColor.IsEmpty; }
		public void ResetBorderColor() { this.BorderColor = Color.Empty; }

		protected bool ShouldSerializeViewStyle() { return this.viewStyle != ViewStyle.Standard; }
		public void ResetViewStyle() { this.ViewStyle = ViewStyle.Standard; }

		protected bool ShouldSerializeMaximizedTabGroupDisplayStyle() { return this.maximizedTabGroupDisplayStyle != MaximizedMdiTabGroupDisplayStyle.CompressUnmaximizedGroups; }
		public void ResetMaximizedTabGroupDisplayStyle() { this.MaximizedTabGroupDisplayStyle = MaximizedMdiTabGroupDisplayStyle.CompressUnmaximizedGroups; }

		protected bool ShouldSerializeIsActiveTabGroupMaximized() { return this.isActiveTabGroupMaximized; }
		public void ResetIsActiveTabGroupMaximized() { this.IsActiveTabGroupMaximized = false; }

		#endregion // ShouldSerialize and Reset

		#region Property change handling

		/// <summary>
		/// A property that moves the groups changed: lay them out again. While layout is suspended the change is
		/// part of a regrouping, which sets the extents itself.
		/// </summary>
		private void OnLayoutPropertyChanged( TabbedMdiPropertyIds property )
		{
			if ( this.IsLayoutSuspended )
				this.TabGroupManager.DirtyAllTabGroups();
			else if ( !this.IsInitializing )
			{
				this.SuspendLayout();
				try
				{
					this.TabGroupManager.DirtyAllTabGroups();
					this.CreateSplitterControls();
					this.InitializeTabGroupExtents( false, true );
				}
				finally
				{
					this.ResumeLayout( true );
				}
			}

			this.NotifyPropChange( property );
		}

		protected override void OnSubObjectPropChanged( PropChangeInfo propChange )
		{
			if ( propChange.Source == this.tabSettings )
				this.DirtyTabGroups( TabbedMdiPropertyIds.TabSettings, propChange );
			else if ( propChange.Source == this.tabGroupSettings )
				this.DirtyTabGroups( TabbedMdiPropertyIds.TabGroupSettings, propChange );
			else if ( propChange.Source == this.appearances || propChange.Source == this.appearanceHolder )
				this.DirtyTabGroups( TabbedMdiPropertyIds.Appearance, propChange );

			base.OnSubObjectPropChanged( propChange );
		}

		#endregion // Property change handling

		#region Hooking the MDI parent and its children

		/// <summary>Starts managing the MDI parent: watches its client and children, and gives its children tabs.</summary>
		private void HookMdiParent()
		{
			if ( this.IsInitializing || null == this.mdiParent || null != this.mdiClient )
				return;

			foreach ( Control control in this.mdiParent.Controls )
			{
				if ( control is MdiClient )
				{
					this.mdiClient = (MdiClient)control;
					break;
				}
			}

			// The form may become an MDI container later: its MDI client is then added to it.
			if ( null == this.mdiClient )
			{
				this.mdiParent.ControlAdded -= new ControlEventHandler( this.OnMdiParentControlAdded );
				this.mdiParent.ControlAdded += new ControlEventHandler( this.OnMdiParentControlAdded );
				return;
			}

			this.mdiParent.ControlAdded -= new ControlEventHandler( this.OnMdiParentControlAdded );
			this.mdiParent.MdiChildActivate += new EventHandler( this.OnMdiChildActivate );
			this.mdiClientSubclasser = new MdiClientSubclasser( this, this.mdiClient );
			this.CachedMdiClientSize();

			Form[] children = this.mdiParent.MdiChildren;
			foreach ( Form form in children )
				this.HookForm( form );

			if ( children.Length > 0 )
				this.CreateTabsForForms( children );

			this.UpdateBorderStyle();
			this.PositionAndSizeTabGroups();
		}

		/// <summary>Stops managing the MDI parent: its children get back their own settings.</summary>
		private void UnhookMdiParent()
		{
			if ( null == this.mdiParent )
				return;

			this.mdiParent.ControlAdded -= new ControlEventHandler( this.OnMdiParentControlAdded );
			this.mdiParent.MdiChildActivate -= new EventHandler( this.OnMdiChildActivate );

			foreach ( Form form in this.mdiParent.MdiChildren )
				this.UnhookForm( form );

			this.ReleaseMdiTabsAndForms();

			if ( null != this.mdiClientSubclasser )
			{
				this.mdiClientSubclasser.Release();
				this.mdiClientSubclasser = null;
			}

			this.mdiClient = null;
		}

		private void OnMdiParentControlAdded( object sender, ControlEventArgs e )
		{
			if ( e.Control is MdiClient )
				this.HookMdiParent();
		}

		private void HookForm( Form form )
		{
			form.VisibleChanged -= new EventHandler( this.OnMdiChildVisibleChanged );
			form.VisibleChanged += new EventHandler( this.OnMdiChildVisibleChanged );
			form.TextChanged -= new EventHandler( this.OnMdiChildTextChanged );
			form.TextChanged += new EventHandler( this.OnMdiChildTextChanged );
			form.Disposed -= new EventHandler( this.OnMdiChildDisposed );
			form.Disposed += new EventHandler( this.OnMdiChildDisposed );
		}

		private void UnhookForm( Form form )
		{
			form.VisibleChanged -= new EventHandler( this.OnMdiChildVisibleChanged );
			form.TextChanged -= new EventHandler( this.OnMdiChildTextChanged );
			form.Disposed -= new EventHandler( this.OnMdiChildDisposed );
		}

		/// <summary>A form became an MDI child: it gets a tab, shown once the form is.</summary>
		internal void OnMdiChildAdded( Form form )
		{
			this.HookForm( form );
			this.GetTabFromForm( form, true, true, true );
		}

		/// <summary>A form left the MDI client (closed, or no longer a child): its tab goes.</summary>
		internal void OnMdiChildRemoved( Form form )
		{
			this.UnhookForm( form );
			this.RemoveTabOfForm( form, true );
		}

		private void OnMdiChildDisposed( object sender, EventArgs e )
		{
			Form form = (Form)sender;
			this.UnhookForm( form );
			this.RemoveTabOfForm( form, false );
		}

		/// <summary>Takes the tab of a form out of its group; a form that left the MDI client or is gone keeps no tab at all.</summary>
		private void RemoveTabOfForm( Form form, bool leftMdiClient )
		{
			MdiTab tab = this.GetTabFromForm( form );
			if ( null == tab )
				return;

			this.SuspendLayout();
			try
			{
				this.RemoveTabFromTabGroup( tab );

				if ( this.HiddenTabs.Contains( tab ) && ( leftMdiClient || form.IsDisposed || form.Disposing ) )
				{
					this.HiddenTabs.Remove( tab );
					this.ReleaseTab( tab );
				}
			}
			finally
			{
				this.ResumeLayout( true );
			}

			this.UpdateActiveTab();
		}

		private void OnMdiChildVisibleChanged( object sender, EventArgs e )
		{
			Form form = (Form)sender;
			if ( form.IsDisposed || form.Disposing )
				return;

			this.GetTabFromForm( form, true, true, true );
		}

		private void OnMdiChildTextChanged( object sender, EventArgs e )
		{
			MdiTab tab = this.GetTabFromForm( (Form)sender );
			if ( null != tab && null != tab.TabGroup )
				tab.TabGroup.DirtyTabManager( MdiTabGroup.TabManagerChangeType.AllMetrics );
		}

		private void OnMdiChildActivate( object sender, EventArgs e )
		{
			Form form = null != this.mdiParent ? this.mdiParent.ActiveMdiChild : null;
			MdiTab tab = null != form ? this.GetTabFromForm( form, true, true, true ) : null;

			if ( null != tab && null != tab.TabGroup && tab.TabGroup.SelectedTab != tab )
			{
				tab.TabGroup.SelectedTab = tab;
				this.ShowSelectedForm( tab.TabGroup );
			}

			this.UpdateActiveTab();
		}

		/// <summary>Makes a tab the selected tab of its group and its form the active MDI child.</summary>
		internal void ActivateTab( MdiTab tab )
		{
			MdiTabGroup tabGroup = tab.TabGroup;
			tabGroup.SelectedTab = tab;
			this.ShowSelectedForm( tabGroup );

			Form form = tab.Form;
			if ( null != form && this.mdiParent.ActiveMdiChild != form )
				form.Activate();

			this.UpdateActiveTab();
		}

		/// <summary>Notes the active tab and raises ActiveTabChanged when it is another one.</summary>
		private void UpdateActiveTab()
		{
			MdiTab activeTab = this.ActiveTab;
			this.CacheLastActiveTabGroup();

			if ( activeTab == this.cachedActiveTab )
				return;

			MdiTab previousTab = this.cachedActiveTab;
			this.cachedActiveTab = activeTab;

			if ( null != activeTab )
				this.lastActivatedTab = activeTab;

			if ( null != previousTab && null != previousTab.TabGroup )
				previousTab.TabGroup.DirtyTabManager( MdiTabGroup.TabManagerChangeType.Display );

			if ( null != activeTab )
				activeTab.TabGroup.DirtyTabManager( MdiTabGroup.TabManagerChangeType.Display );

			this.VerifyMaximizedTabGroup();
			this.InvokeEvent( TabbedMdiEventIds.ActiveTabChanged, new MdiTabEventArgs( activeTab ) );
		}

		internal void OnMdiClientResized()
		{
			// A size change while the controls are being placed is taken up once they are.
			if ( this.MdiClientSize == this.lastMdiClientSize || this.positioningControls )
				return;

			this.CachedMdiClientSize();
			this.TabGroupManager.DirtyAllTabGroups();
			this.SuspendLayout();
			try
			{
				this.InitializeTabGroupExtents( false );
			}
			finally
			{
				this.ResumeLayout( true );
			}
		}

		private void OnApplicationIdle( object sender, EventArgs e )
		{
			Application.Idle -= new EventHandler( this.OnApplicationIdle );
			this.hookedIdle = false;
			this.DelayedMdiClientRedraw();
		}

		/// <summary>Turns the MDI client's painting back on once a new child has settled.</summary>
		private void DelayedMdiClientRedraw()
		{
			this.delayedRedraw = null;

			if ( null != this.mdiClient && !this.mdiClient.IsDisposed )
				NativeWindowMethods.SetRedraw( this.mdiClient, true, true );
		}

		#endregion // Hooking the MDI parent and its children

		#region Tabs

		private MdiTab CreateMdiTab( Form form )
		{
			return new MdiTab( form );
		}

		/// <summary>Shows a hidden tab in the group of the active tab (else the last group; else a new first group).</summary>
		private void AddTabToTabGroup( MdiTab tab )
		{
			MdiTabGroup tabGroup = this.lastActiveTabGroup;

			if ( null == tabGroup || tabGroup.Manager != this || tabGroup.Index < 0 || tabGroup.HasTabGroups )
				tabGroup = this.GetLastLeafTabGroup( this.TabGroups );

			this.SuspendLayout();
			try
			{
				if ( null == tabGroup )
					tabGroup = this.CreateNewTabGroup( 0, this.AvailableMdiClientExtent, null );

				this.MoveTab( tab, tabGroup, tabGroup.Tabs.Count, true, false );

				if ( null == tabGroup.SelectedTab || tab.Form == ( null != this.mdiParent ? this.mdiParent.ActiveMdiChild : null ) )
					tabGroup.SelectedTab = tab;

				this.InitializeTabFormSettings( tab );
			}
			finally
			{
				this.ResumeLayout( true );
			}
		}

		/// <summary>Sets a tab's form up to show in its tab group.</summary>
		private void InitializeTabFormSettings( MdiTab tab )
		{
			if ( null == tab || null == tab.Form || !this.Enabled || null == this.mdiParent )
				return;

			tab.InitializeFormSettings();
			this.ResetFormPosition( tab );
		}

		/// <summary>Gives every tab's form back its own settings and lets the tabs go.</summary>
		private void ReleaseMdiTabsAndForms()
		{
			if ( this.HasTabGroups )
			{
				foreach ( MdiTabGroup tabGroup in this.tabGroups.GetNestedTabGroups( true ) )
				{
					foreach ( MdiTab tab in tabGroup.Tabs )
						this.ReleaseTab( tab );
				}
			}

			if ( this.HasHiddenTabs )
			{
				foreach ( MdiTab tab in this.hiddenTabs )
					this.ReleaseTab( tab );

				this.hiddenTabs.Clear();
			}

			this.ResetTabGroups();
			this.cachedActiveTab = null;
			this.lastActivatedTab = null;
			this.tabForContextMenu = null;
		}

		private void ReleaseTab( MdiTab tab )
		{
			if ( tab.IsCustomTab )
				tab.CustomMdiTab.IsMdiTab = false;

			tab.RestoreTabFormSettings();
			tab.InitializeOwner( null );
			tab.MdiChild = null;
		}

		/// <summary>
		/// The MDI child that a loaded tab stood for: the custom tab form whose UniqueId, or else the form whose
		/// Name, is the tab's PersistedInfo, and that has no tab of its own yet.
		/// </summary>
		private Form FindMatchingForm( MdiTab tab )
		{
			if ( null == this.mdiParent || null == tab.PersistedInfo )
				return null;

			string info = tab.PersistedInfo.ToString();
			Form byName = null;

			foreach ( Form form in this.mdiParent.MdiChildren )
			{
				if ( null != this.GetTabFromForm( form ) )
					continue;

				ICustomMdiTab customTab = form as ICustomMdiTab;
				if ( null != customTab && info == customTab.UniqueId )
					return form;

				if ( null == byName && info == form.Name )
					byName = form;
			}

			return byName;
		}

		/// <summary>Makes sure a group that has tabs has one of them selected (bringing its form to the front when asked).</summary>
		private void EnsureTabIsSelected( MdiTabGroup tabGroup, bool showForm )
		{
			if ( null == tabGroup || !tabGroup.HasTabs )
				return;

			// The active tab is always the selected tab of its group.
			MdiTab selectedTab = tabGroup.SelectedTab;
			MdiTab activeTab = this.ActiveTab;
			if ( null != activeTab && activeTab.TabGroup == tabGroup )
				tabGroup.SelectedTab = activeTab;
			else if ( null == selectedTab || !tabGroup.Tabs.Contains( selectedTab ) )
				tabGroup.SelectedTab = tabGroup.Tabs[ tabGroup.Tabs.Count - 1 ];

			if ( null == tabGroup.FirstDisplayedTab || !tabGroup.Tabs.Contains( tabGroup.FirstDisplayedTab ) )
				tabGroup.FirstDisplayedTab = tabGroup.Tabs[ 0 ];

			if ( showForm )
				this.ShowSelectedForm( tabGroup );
		}

		/// <summary>Makes sure the active tab is the selected tab of its group.</summary>
		private void EnsureActiveTabIsSelected( bool showForm )
		{
			MdiTab activeTab = this.ActiveTab;
			if ( null == activeTab || null == activeTab.TabGroup )
				return;

			activeTab.TabGroup.SelectedTab = activeTab;

			if ( showForm )
				this.ShowSelectedForm( activeTab.TabGroup );
		}

		/// <summary>Brings the form of a group's selected tab in front of the group's other forms.</summary>
		private void ShowSelectedForm( MdiTabGroup tabGroup )
		{
			MdiTab selectedTab = tabGroup.SelectedTab;
			if ( null == selectedTab || !selectedTab.IsFormVisible )
				return;

			// The active form of another group stays the front MDI child (where the front child is the active one,
			// bringing another forward would activate it).
			Form activeForm = null != this.mdiParent ? this.mdiParent.ActiveMdiChild : null;
			selectedTab.Form.BringToFront();

			if ( null != activeForm && activeForm != selectedTab.Form )
			{
				MdiTab activeTab = this.GetTabFromForm( activeForm );
				if ( null != activeTab && null != activeTab.TabGroup && activeTab.TabGroup != tabGroup )
					activeForm.BringToFront();
			}
		}

		/// <summary>The index, in the collection of parent (null: the top groups), of the group that holds the tab; -1 when none does.</summary>
		internal int GetTabGroupIndex( MdiTab tab, MdiTabGroup parent )
		{
			if ( null == tab )
				return -1;

			for ( MdiTabGroup tabGroup = tab.TabGroup; null != tabGroup; tabGroup = tabGroup.Parent )
			{
				if ( tabGroup.Parent == parent )
					return tabGroup.Index;
			}

			return -1;
		}

		/// <summary>The tab under a point of the screen, or null.</summary>
		private MdiTab TabFromPoint( Point screenPoint )
		{
			foreach ( MdiTabGroupControl tabGroupControl in this.tabGroupControls.Values )
			{
				if ( !tabGroupControl.Visible )
					continue;

				Point clientPoint = tabGroupControl.PointToClient( screenPoint );
				if ( tabGroupControl.ClientRectangle.Contains( clientPoint ) )
					return tabGroupControl.TabFromPoint( clientPoint );
			}

			return null;
		}

		#endregion // Tabs

		#region Tab groups

		/// <summary>Makes a tab group at a position of the top groups or of a parent's groups.</summary>
		private MdiTabGroup CreateNewTabGroup( int index, int extent, MdiTabGroup parent )
		{
			MdiTabGroup tabGroup = new MdiTabGroup();
			MdiTabGroupsCollection collection = null == parent ? this.TabGroups : parent.TabGroups;

			collection.Insert( index, tabGroup );
			tabGroup.InitializeParentTabGroup( parent );
			tabGroup.InitializeTabbedMdiManager( this );
			tabGroup.InitializeExtent( extent );

			this.InvokeEvent( TabbedMdiEventIds.InitializeTabGroup, new MdiTabGroupEventArgs( tabGroup ) );

			return tabGroup;
		}

		/// <summary>The last group that shows tabs, in the order the groups show.</summary>
		private MdiTabGroup GetLastLeafTabGroup( MdiTabGroupsCollection tabGroups )
		{
			MdiTabGroup[] leaves = tabGroups.GetNestedTabGroups( true );
			return leaves.Length > 0 ? leaves[ leaves.Length - 1 ] : null;
		}

		internal MdiTabGroupControl GetTabGroupControl( MdiTabGroup tabGroup )
		{
			return null != tabGroup ? this.tabGroupControls[ tabGroup ] as MdiTabGroupControl : null;
		}

		/// <summary>Height of a group's tab strip: a line of its font and some room.</summary>
		internal int GetTabAreaHeight( MdiTabGroup tabGroup )
		{
			int height = this.GetBaseFont( tabGroup ).Height + 8;

			if ( null != this.imageList )
				height = Math.Max( height, this.imageSize.Height + 6 );

			return height;
		}

		/// <summary>The extent that the groups of a level span across: the MDI client's for the top, else the parent's less its splitter.</summary>
		private int CalculateCommonExtent( MdiTabGroup parent )
		{
			if ( null == parent )
				return this.CommonMdiClientExtent;

			int extent = parent.Extent;
			if ( this.TabGroupManager.NeedsSplitter( parent ) )
				extent -= this.SplitterWidth;

			return Math.Max( 0, extent );
		}

		/// <summary>The extent that the child groups of a group share.</summary>
		private int CalculateSizableExtent( MdiTabGroup tabGroup )
		{
			return this.CalculateCommonExtent( tabGroup.Parent );
		}

		/// <summary>
		/// Works out new extents for the groups of a level so that they add up to availableExtent, and then for
		/// the levels below (whose groups share this level's commonExtent). A group that has no extent yet gets
		/// an even share and the others give up room in proportion; while a group is maximized the groups
		/// beside it shrink to their smallest extent.
		/// </summary>
		private void InitializeTabGroupExtentsHelper( TabGroupExtentInfoCollection extentInfos, MdiTabGroupsCollection tabGroups, int availableExtent, int commonExtent )
		{
			int count = tabGroups.Count;
			if ( 0 == count )
				return;

			int[] extents = new int[ count ];
			int maximizedIndex = -1;

			if ( null != this.maximizedTabGroup )
			{
				for ( int i = 0; i < count; i++ )
				{
					for ( MdiTabGroup tabGroup = this.maximizedTabGroup; null != tabGroup; tabGroup = tabGroup.Parent )
					{
						if ( tabGroup == tabGroups[i] )
							maximizedIndex = i;
					}
				}
			}

			if ( maximizedIndex >= 0 )
			{
				int rest = availableExtent;
				for ( int i = 0; i < count; i++ )
				{
					if ( i == maximizedIndex )
						continue;

					extents[i] = this.GetMinimumTabGroupExtent( tabGroups[i] );
					rest -= extents[i];
				}

				extents[ maximizedIndex ] = Math.Max( 0, rest );
			}
			else
			{
				int newCount = 0;
				long oldSum = 0;
				for ( int i = 0; i < count; i++ )
				{
					int extent = tabGroups[i].ExtentForAdjustments;
					if ( extent <= 0 )
						newCount++;
					else
						oldSum += extent;
				}

				int share = availableExtent / count;
				int forOld = availableExtent - share * newCount;

				for ( int i = 0; i < count; i++ )
				{
					int extent = tabGroups[i].ExtentForAdjustments;
					if ( extent <= 0 )
						extents[i] = share;
					else
						extents[i] = (int)( extent * (long)forOld / oldSum );
				}

				// The last group takes what rounding left over.
				int sum = 0;
				for ( int i = 0; i < count - 1; i++ )
					sum += extents[i];

				extents[ count - 1 ] = availableExtent - sum;
			}

			for ( int i = 0; i < count; i++ )
			{
				MdiTabGroup tabGroup = tabGroups[i];
				extentInfos.Add( tabGroup, extents[i] );

				if ( tabGroup.HasTabGroups )
				{
					int childCommonExtent = extents[i];
					if ( this.TabGroupManager.NeedsSplitter( tabGroup ) )
						childCommonExtent -= this.SplitterWidth;

					this.InitializeTabGroupExtentsHelper( extentInfos, tabGroup.TabGroups, commonExtent, Math.Max( 0, childCommonExtent ) );
				}
			}
		}

		#endregion // Tab groups

		#region Maximizing

		/// <summary>Maximizes a tab group, keeping the extents the groups are to get back when asked.</summary>
		private void MaximizeTabGroup( MdiTabGroup tabGroup, bool cachePreMaximizedExtents )
		{
			if ( cachePreMaximizedExtents && this.HasTabGroups )
			{
				foreach ( MdiTabGroup tg in this.tabGroups.GetNestedTabGroups( false ) )
					tg.CachePreMaximizedExtent( tg.Extent );
			}

			this.maximizedTabGroup = tabGroup;
			this.RefreshMaximizedTabGroupExtents();
			this.SynchronizeSplitterProperties();
		}

		/// <summary>Gives the groups back the extents they had before the maximize.</summary>
		private void RestoreMaximizedTabGroup()
		{
			if ( null == this.maximizedTabGroup )
				return;

			MdiTabGroup[] all = this.TabGroups.GetNestedTabGroups( false );
			int[] extents = new int[ all.Length ];

			this.isActiveTabGroupMaximized = true;
			for ( int i = 0; i < all.Length; i++ )
				extents[i] = all[i].ExtentForAdjustments;

			this.isActiveTabGroupMaximized = false;
			this.maximizedTabGroup = null;

			this.SuspendLayout();
			try
			{
				for ( int i = 0; i < all.Length; i++ )
				{
					all[i].InitializeExtent( extents[i] );
					all[i].CachePreMaximizedExtent( -1 );
				}

				this.InitializeTabGroupExtents( true );
				this.SynchronizeSplitterProperties();
			}
			finally
			{
				this.ResumeLayout( true );
			}
		}

		/// <summary>While the active group is to be maximized, keeps the maximized group the active one.</summary>
		private void VerifyMaximizedTabGroup()
		{
			if ( !this.isActiveTabGroupMaximized || this.IsInitializing )
				return;

			MdiTabGroup activeGroup = null != this.lastActiveTabGroup && this.lastActiveTabGroup.Index >= 0 ? this.lastActiveTabGroup : null;

			if ( null == activeGroup )
			{
				if ( null != this.maximizedTabGroup && ( null == this.maximizedTabGroup.Manager || this.maximizedTabGroup.Index < 0 ) )
					this.MaximizeTabGroup( this.GetLastLeafTabGroup( this.TabGroups ), false );

				return;
			}

			if ( activeGroup != this.maximizedTabGroup )
				this.MaximizeTabGroup( activeGroup, false );
		}

		#endregion // Maximizing

		#region Controls and layout

		/// <summary>Makes the tab strip controls of the groups that show tabs, and drops those of groups that no longer do.</summary>
		private void CreateTabGroupControls()
		{
			if ( this.IsInitializing || !this.Enabled || null == this.mdiParent || null == this.mdiClient )
				return;

			ArrayList leaves = new ArrayList( this.TabGroups.GetNestedTabGroups( true ) );

			foreach ( MdiTabGroup tabGroup in new ArrayList( this.tabGroupControls.Keys ) )
			{
				if ( !leaves.Contains( tabGroup ) )
					this.RemoveTabGroupControl( tabGroup );
			}

			foreach ( MdiTabGroup tabGroup in leaves )
			{
				if ( null != this.tabGroupControls[ tabGroup ] )
					continue;

				MdiTabGroupControl control = new MdiTabGroupControl( this, tabGroup );
				control.ContextMenu = this.TabContextMenu;
				control.Font = this.GetBaseFont( tabGroup );
				this.tabGroupControls[ tabGroup ] = control;
				this.mdiParent.Controls.Add( control );
				control.BringToFront();
			}
		}

		/// <summary>Makes the splitter bars of the groups that need one, and drops the others.</summary>
		private void CreateSplitterControls()
		{
			if ( this.IsInitializing || !this.Enabled || null == this.mdiParent || null == this.mdiClient )
				return;

			ArrayList needed = new ArrayList();
			foreach ( MdiTabGroup tabGroup in this.TabGroups.GetNestedTabGroups( false ) )
			{
				if ( this.TabGroupManager.NeedsSplitter( tabGroup ) )
					needed.Add( tabGroup );
			}

			foreach ( MdiTabGroup tabGroup in new ArrayList( this.splitterControls.Keys ) )
			{
				if ( !needed.Contains( tabGroup ) )
					this.RemoveSplitterControl( tabGroup );
			}

			foreach ( MdiTabGroup tabGroup in needed )
			{
				if ( null != this.splitterControls[ tabGroup ] )
					continue;

				SplitterBarControl splitter = new SplitterBarControl();
				splitter.SplitterDragged += new EventHandler<SplitterDraggedEventArgs>( this.OnSplitterDragged );
				this.splitterControls[ tabGroup ] = splitter;
				this.mdiParent.Controls.Add( splitter );
				splitter.BringToFront();
			}

			this.SynchronizeSplitterProperties();
		}

		private void RemoveTabGroupControl( MdiTabGroup tabGroup )
		{
			Control control = this.tabGroupControls[ tabGroup ] as Control;
			if ( null == control )
				return;

			this.tabGroupControls.Remove( tabGroup );
			control.ContextMenu = null;

			if ( null != control.Parent )
				control.Parent.Controls.Remove( control );

			control.Dispose();
		}

		private void RemoveTabGroupControls()
		{
			foreach ( MdiTabGroup tabGroup in new ArrayList( this.tabGroupControls.Keys ) )
				this.RemoveTabGroupControl( tabGroup );
		}

		private void RemoveSplitterControl( MdiTabGroup tabGroup )
		{
			SplitterBarControl splitter = this.splitterControls[ tabGroup ] as SplitterBarControl;
			if ( null == splitter )
				return;

			this.splitterControls.Remove( tabGroup );
			splitter.SplitterDragged -= new EventHandler<SplitterDraggedEventArgs>( this.OnSplitterDragged );

			if ( null != splitter.Parent )
				splitter.Parent.Controls.Remove( splitter );

			splitter.Dispose();
		}

		private void RemoveSplitterControls()
		{
			foreach ( MdiTabGroup tabGroup in new ArrayList( this.splitterControls.Keys ) )
				this.RemoveSplitterControl( tabGroup );
		}

		private void OnSplitterDragged( object sender, SplitterDraggedEventArgs e )
		{
			MdiTabGroup tabGroup = this.GetTabGroupFromSplitter( sender as SplitterBarControl );
			if ( null != tabGroup )
				this.UpdateTabGroupExtent( tabGroup, tabGroup.ExtentForAdjustments + e.Delta );
		}

		private void ResolveSplitterAppearance( SplitterBarControl splitter, ref Color borderColor )
		{
			if ( !this.borderColor.IsEmpty )
				borderColor = this.borderColor;
		}

		/// <summary>
		/// Places the tab strips, splitters and forms of every group where the layout puts them, with the
		/// selected form of each group in front of the group's other forms.
		/// </summary>
		private void PositionAndSizeTabGroups()
		{
			if ( this.IsLayoutSuspended || this.IsInitializing || this.positioningControls || !this.Enabled
				|| null == this.mdiParent || null == this.mdiClient || this.mdiClient.IsDisposed )
				return;

			this.positioningControls = true;
			this.suspendExtentInitialization = true;
			try
			{
				this.CreateTabGroupControls();
				this.CreateSplitterControls();
				this.TabGroupManager.CalculateLayout();

				// The controls sit on the MDI form, over the MDI client's area.
				Point offset = this.mdiClient.Location;
				offset.Offset( ( this.mdiClient.Width - this.mdiClient.ClientSize.Width ) / 2,
					( this.mdiClient.Height - this.mdiClient.ClientSize.Height ) / 2 );

				foreach ( MdiTabGroup tabGroup in this.TabGroups.GetNestedTabGroups( true ) )
				{
					MdiTabGroupControl control = this.GetTabGroupControl( tabGroup );
					if ( null != control )
					{
						Rectangle rect = this.TabGroupManager.GetTabAreaRectangle( tabGroup );
						rect.Offset( offset );
						control.Bounds = rect;
						control.BringToFront();
						control.Invalidate();
					}

					Rectangle formRect = this.TabGroupManager.GetFormPosition( tabGroup );
					foreach ( MdiTab tab in tabGroup.Tabs )
					{
						Form form = tab.Form;
						if ( null != form && tab.IsFormInitialized && !form.IsDisposed && form.WindowState == FormWindowState.Normal )
							form.Bounds = formRect;
					}

					this.ShowSelectedForm( tabGroup );
				}

				foreach ( MdiTabGroup tabGroup in this.splitterControls.Keys )
				{
					Control splitter = (Control)this.splitterControls[ tabGroup ];
					Rectangle rect = this.TabGroupManager.GetSplitterControlRectangle( tabGroup );
					rect.Offset( offset );
					splitter.Bounds = rect;
					splitter.BringToFront();
				}

				this.RefreshSplitterIntersections();
			}
			finally
			{
				this.suspendExtentInitialization = false;
				this.positioningControls = false;
			}

			if ( this.MdiClientSize != this.lastMdiClientSize )
				this.OnMdiClientResized();
		}

		/// <summary>Draws the image of a "new group" menu item: a window split in two.</summary>
		private static Image CreateSplitImage( Orientation orientation )
		{
			Bitmap bitmap = new Bitmap( 16, 16 );
			using ( Graphics g = Graphics.FromImage( bitmap ) )
			{
				g.Clear( Color.Transparent );
				g.DrawRectangle( SystemPens.ControlText, 1, 2, 13, 11 );

				if ( orientation == Orientation.Vertical )
					g.DrawLine( SystemPens.ControlText, 8, 2, 8, 13 );
				else
					g.DrawLine( SystemPens.ControlText, 1, 8, 14, 8 );
			}

			return bitmap;
		}

		#endregion // Controls and layout

		#region Dispose

		protected override void Dispose( bool disposing )
		{
			if ( disposing )
			{
				if ( this.hookedIdle )
				{
					Application.Idle -= new EventHandler( this.OnApplicationIdle );
					this.hookedIdle = false;
				}

				if ( null != this.mdiParent && !this.mdiParent.IsDisposed && !this.mdiParent.Disposing )
					this.UnhookMdiParent();
				else if ( null != this.mdiClientSubclasser )
				{
					this.mdiClientSubclasser.Release();
					this.mdiClientSubclasser = null;
				}

				this.RemoveSplitterControls();
				this.RemoveTabGroupControls();

				if ( null != this.tabContextMenu )
				{
					this.tabContextMenu.Dispose();
					this.tabContextMenu = null;
				}

				this.mdiParent = null;
				this.mdiClient = null;
			}

			base.Dispose( disposing );
		}

		#endregion // Dispose
	}
}
