using System;
using System.ComponentModel;
using System.Globalization;
using System.Windows.Forms;

// The manager's files import these namespaces; nothing in them is needed yet.
namespace Infragistics.Win.Design { }
namespace Infragistics.Win.UltraWinTabbedMdi.Design { }

namespace Infragistics.Win.UltraWinTabbedMdi
{
	#region Enums

	/// <summary>Events of the <see cref="UltraTabbedMdiManager"/>.</summary>
	public enum TabbedMdiEventIds
	{
		InitializeTab,
		InitializeTabGroup,
		InitializeContextMenu,
		RestoreTab,
		StoreTab,
		TabMoving,
		TabMoved,
		TabDisplaying,
		TabDisplayed,
		TabGroupResizing,
		TabGroupResized,
		ActiveTabChanged,
	}

	/// <summary>Properties of the tabbed MDI objects, as reported in property change notifications.</summary>
	public enum TabbedMdiPropertyIds
	{
		AllowHorizontalTabGroups,
		AllowVerticalTabGroups,
		AllowNestedTabGroups,
		AllowMaximize,
		AllowClose,
		AllowDrag,
		AllowDrop,
		Appearance,
		Appearances,
		SplitterAppearance,
		TabSettings,
		TabGroupSettings,
		Settings,
		TabGroups,
		Tabs,
		HiddenTabs,
		ShowToolTips,
		UseMnemonics,
		Orientation,
		SplitterBorderStyle,
		SplitterWidth,
		MaxTabGroups,
		ImageList,
		ImageSize,
		ImageTransparentColor,
		BorderStyle,
		BorderColor,
		ViewStyle,
		MaximizedTabGroupDisplayStyle,
		IsActiveTabGroupMaximized,
		Extent,
		Text,
	}

	/// <summary>The items of the tab context menu; the value of each is its slot in the manager's item cache.</summary>
	public enum MdiTabMenuItems
	{
		Close = 0,
		CloseSeparator = 1,
		NewHorizontalGroup = 2,
		NewVerticalGroup = 3,
		MoveToNextGroup = 4,
		MoveToPreviousGroup = 5,
		CancelSeparator = 6,
		Cancel = 7,
		MaximizeSeparator = 8,
		Maximize = 9,
	}

	/// <summary>Which tab context menu is shown: the one of a right click, or the one after a tab was dragged.</summary>
	public enum MdiTabContextMenu
	{
		Default,
		Reposition,
	}

	/// <summary>Where a new tab group goes relative to an existing one.</summary>
	public enum RelativePosition
	{
		Before = 0,
		After = 1,
		Left = Before,
		Top = Before,
		Right = After,
		Bottom = After,
	}

	/// <summary>A tab group relative to another in the same collection.</summary>
	public enum MdiTabGroupPosition
	{
		First,
		Last,
		Next,
		Previous,
	}

	/// <summary>How far a tab may be dragged.</summary>
	public enum MdiTabDragStyle
	{
		Default,
		None,
		WithinGroup,
		WithinAndAcrossGroups,
	}

	/// <summary>How the tab groups show while the active one is maximized.</summary>
	public enum MaximizedMdiTabGroupDisplayStyle
	{
		/// <summary>The other groups shrink to their smallest extent.</summary>
		CompressUnmaximizedGroups,
	}

	/// <summary>Border drawn around the MDI client area.</summary>
	public enum MdiClientBorderStyle
	{
		None,
		Solid,
	}

	/// <summary>The look of the tabs.</summary>
	public enum ViewStyle
	{
		Standard,
		VisualStudio2005,
	}

	#endregion // Enums

	#region Interfaces

	/// <summary>An object that supplies the image list of its tabs.</summary>
	public interface IImageListProvider
	{
		ImageList ImageList { get; }
	}

	/// <summary>An MDI child form that takes part in how its tab is kept and shown.</summary>
	public interface ICustomMdiTab
	{
		/// <summary>Identifies the form across a save and load of the tab layout.</summary>
		string UniqueId { get; }

		/// <summary>Set while the form is shown as a tab.</summary>
		bool IsMdiTab { get; set; }

		/// <summary>Lets the form add to the context menu of its tab.</summary>
		void InitializeMenu( ContextMenu menu );
	}

	#endregion // Interfaces

	#region Event args and handlers

	/// <summary>Event data that names a tab.</summary>
	public class MdiTabEventArgs : EventArgs
	{
		private MdiTab tab;

		public MdiTabEventArgs( MdiTab tab )
		{
			this.tab = tab;
		}

		public MdiTab Tab { get { return this.tab; } }
	}

	public delegate void MdiTabEventHandler( object sender, MdiTabEventArgs e );

	/// <summary>Event data of the TabMoving event: the tab, and where it goes.</summary>
	public class MdiTabMovingEventArgs : CancelEventArgs
	{
		private MdiTab tab;
		private MdiTabGroup tabGroup;
		private int tabIndex;

		public MdiTabMovingEventArgs( MdiTab tab, MdiTabGroup tabGroup, int tabIndex )
		{
			this.tab = tab;
			this.tabGroup = tabGroup;
			this.tabIndex = tabIndex;
		}

		public MdiTab Tab { get { return this.tab; } }
		public MdiTabGroup TabGroup { get { return this.tabGroup; } }
		public int TabIndex { get { return this.tabIndex; } }
	}

	public delegate void MdiTabMovingEventHandler( object sender, MdiTabMovingEventArgs e );

	/// <summary>Event data of the InitializeContextMenu event.</summary>
	public class MdiTabContextMenuEventArgs : CancelEventArgs
	{
		private UltraTabbedMdiManager manager;
		private MdiTab tab;
		private ContextMenu contextMenu;
		private MdiTabContextMenu contextMenuType;

		public MdiTabContextMenuEventArgs( UltraTabbedMdiManager manager, MdiTab tab, ContextMenu contextMenu, MdiTabContextMenu contextMenuType )
		{
			this.manager = manager;
			this.tab = tab;
			this.contextMenu = contextMenu;
			this.contextMenuType = contextMenuType;
		}

		public UltraTabbedMdiManager Manager { get { return this.manager; } }
		public MdiTab Tab { get { return this.tab; } }
		public ContextMenu ContextMenu { get { return this.contextMenu; } }
		public MdiTabContextMenu ContextMenuType { get { return this.contextMenuType; } }
	}

	public delegate void MdiTabContextMenuEventHandler( object sender, MdiTabContextMenuEventArgs e );

	/// <summary>Event data of the RestoreTab event: a loaded tab, and the form it is to show.</summary>
	public class RestoreTabEventArgs : MdiTabEventArgs
	{
		private bool isVisibleTab;
		private Form form;

		public RestoreTabEventArgs( MdiTab tab, bool isVisibleTab ) : base( tab )
		{
			this.isVisibleTab = isVisibleTab;
		}

		/// <summary>True for a tab of a tab group, false for a hidden tab.</summary>
		public bool IsVisibleTab { get { return this.isVisibleTab; } }

		/// <summary>The MDI child form the tab shows; a handler sets it, or leaves the one found for the tab's PersistedInfo.</summary>
		public Form Form
		{
			get { return this.form; }
			set { this.form = value; }
		}
	}

	public delegate void RestoreTabEventHandler( object sender, RestoreTabEventArgs e );

	/// <summary>Event data of the StoreTab event, raised for each tab before the layout is saved.</summary>
	public class StoreTabEventArgs : EventArgs
	{
		private MdiTab tab;

		public StoreTabEventArgs( MdiTab tab )
		{
			this.tab = tab;
		}

		internal void Initialize( MdiTab tab )
		{
			this.tab = tab;
		}

		public MdiTab Tab { get { return this.tab; } }
	}

	public delegate void StoreTabEventHandler( object sender, StoreTabEventArgs e );

	/// <summary>Event data that names a tab group.</summary>
	public class MdiTabGroupEventArgs : EventArgs
	{
		private MdiTabGroup tabGroup;

		public MdiTabGroupEventArgs( MdiTabGroup tabGroup )
		{
			this.tabGroup = tabGroup;
		}

		public MdiTabGroup TabGroup { get { return this.tabGroup; } }
	}

	public delegate void MdiTabGroupEventHandler( object sender, MdiTabGroupEventArgs e );

	/// <summary>Event data of the TabGroupResizing event: the groups and the extents they are about to get.</summary>
	public class MdiTabGroupResizingEventArgs : CancelEventArgs
	{
		private MdiTabGroup[] tabGroups;
		private int[] extents;

		public MdiTabGroupResizingEventArgs( MdiTabGroup[] tabGroups, int[] extents )
		{
			this.tabGroups = tabGroups;
			this.extents = extents;
		}

		public MdiTabGroup[] TabGroups { get { return this.tabGroups; } }
		public int[] Extents { get { return this.extents; } }
	}

	public delegate void MdiTabGroupResizingEventHandler( object sender, MdiTabGroupResizingEventArgs e );

	/// <summary>Event data of the TabGroupResized event.</summary>
	public class MdiTabGroupResizedEventArgs : EventArgs
	{
		private MdiTabGroupsCollection tabGroups;

		public MdiTabGroupResizedEventArgs( MdiTabGroupsCollection tabGroups )
		{
			this.tabGroups = tabGroups;
		}

		public MdiTabGroupsCollection TabGroups { get { return this.tabGroups; } }
	}

	public delegate void MdiTabGroupResizedEventHandler( object sender, MdiTabGroupResizedEventArgs e );

	#endregion // Event args and handlers

	#region TabbedMdiEventManager

	/// <summary>Tracks which events of the manager are being raised.</summary>
	public class TabbedMdiEventManager
	{
		private int[] inProgress = new int[ Enum.GetValues( typeof( TabbedMdiEventIds ) ).Length ];

		/// <summary>True while a handler of the event runs.</summary>
		public bool InProgress( TabbedMdiEventIds id )
		{
			return this.inProgress[ (int)id ] > 0;
		}

		internal void IncrementInProgress( TabbedMdiEventIds id )
		{
			this.inProgress[ (int)id ]++;
		}

		internal void DecrementInProgress( TabbedMdiEventIds id )
		{
			this.inProgress[ (int)id ]--;
		}
	}

	#endregion // TabbedMdiEventManager

	#region SR and localized attributes

	/// <summary>
	/// The assembly's resource strings: the captions and messages kept in the SR resource (SR.resx).
	/// </summary>
	internal static class SR
	{
		private static readonly System.Resources.ResourceManager resources = new System.Resources.ResourceManager( typeof( SR ).Namespace + ".SR", typeof( SR ).Assembly );

		public static string GetString( string name )
		{
			return GetString( null, name );
		}

		public static string GetString( CultureInfo culture, string name )
		{
			return resources.GetString( name, culture );
		}
	}

	/// <summary>A description looked up among the assembly's resource strings.</summary>
	[AttributeUsage( AttributeTargets.All )]
	internal sealed class LocalizedDescriptionAttribute : DescriptionAttribute
	{
		public LocalizedDescriptionAttribute( string name ) : base( SR.GetString( name ) )
		{
		}
	}

	/// <summary>A category looked up among the assembly's resource strings.</summary>
	[AttributeUsage( AttributeTargets.All )]
	internal sealed class LocalizedCategoryAttribute : CategoryAttribute
	{
		public LocalizedCategoryAttribute( string name ) : base( name )
		{
		}

		protected override string GetLocalizedString( string value )
		{
			return SR.GetString( value );
		}
	}

	#endregion // SR and localized attributes
}

namespace Infragistics.Win.UltraWinTabbedMdi.Serialization
{
	/// <summary>
	/// Resolves the types of a saved tab layout to this assembly, whatever version of it wrote the layout.
	/// </summary>
	public class Binder : System.Runtime.Serialization.SerializationBinder
	{
		public override Type BindToType( string assemblyName, string typeName )
		{
			System.Reflection.Assembly thisAssembly = typeof( Binder ).Assembly;

			Type type = thisAssembly.GetType( typeName );
			if ( null != type )
				return type;

			return Type.GetType( typeName + ", " + assemblyName );
		}
	}
}
