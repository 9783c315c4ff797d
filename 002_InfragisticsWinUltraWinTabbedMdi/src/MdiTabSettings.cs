using System;
using Infragistics.Shared;

namespace Infragistics.Win.UltraWinTabbedMdi
{
	#region MdiTabSettings

	/// <summary>Settings of tabs: of one tab, or of all the tabs of a manager.</summary>
	[Serializable]
	public class MdiTabSettings
	{
		private DefaultableBoolean allowClose = DefaultableBoolean.Default;
		private MdiTabDragStyle allowDrag = MdiTabDragStyle.Default;

		[NonSerialized] private object owner;

		[field: NonSerialized]
		public event SubObjectPropChangeEventHandler SubObjectPropChanged;

		/// <summary>Whether the tab may be closed.</summary>
		public DefaultableBoolean AllowClose
		{
			get { return this.allowClose; }
			set
			{
				if ( this.allowClose == value )
					return;

				this.allowClose = value;
				this.NotifyPropChange( TabbedMdiPropertyIds.AllowClose );
			}
		}

		/// <summary>How far the tab may be dragged: within its group, or into others.</summary>
		public MdiTabDragStyle AllowDrag
		{
			get { return this.allowDrag; }
			set
			{
				if ( this.allowDrag == value )
					return;

				this.allowDrag = value;
				this.NotifyPropChange( TabbedMdiPropertyIds.AllowDrag );
			}
		}

		internal void InitializeOwner( object owner )
		{
			this.owner = owner;
		}

		/// <summary>Takes over the values of other settings.</summary>
		internal void InitializeFrom( MdiTabSettings source )
		{
			this.AllowClose = null != source ? source.allowClose : DefaultableBoolean.Default;
			this.AllowDrag = null != source ? source.allowDrag : MdiTabDragStyle.Default;
		}

		internal bool ShouldSerialize()
		{
			return this.allowClose != DefaultableBoolean.Default || this.allowDrag != MdiTabDragStyle.Default;
		}

		internal void Reset()
		{
			this.InitializeFrom( null );
		}

		private void NotifyPropChange( TabbedMdiPropertyIds id )
		{
			if ( null != this.SubObjectPropChanged )
				this.SubObjectPropChanged( new PropChangeInfo( this, id, null ) );
		}
	}

	/// <summary>The tab settings that apply: the tab's own, then the manager's, then the defaults.</summary>
	public class MdiTabSettingsResolved
	{
		private MdiTabSettings settings;
		private MdiTabSettings managerSettings;

		internal MdiTabSettingsResolved( MdiTabSettings settings, MdiTabSettings managerSettings )
		{
			this.settings = settings;
			this.managerSettings = managerSettings;
		}

		public bool AllowClose
		{
			get
			{
				DefaultableBoolean value = null != this.settings ? this.settings.AllowClose : DefaultableBoolean.Default;
				if ( value == DefaultableBoolean.Default && null != this.managerSettings )
					value = this.managerSettings.AllowClose;

				return value != DefaultableBoolean.False;
			}
		}

		public MdiTabDragStyle AllowDrag
		{
			get
			{
				MdiTabDragStyle value = null != this.settings ? this.settings.AllowDrag : MdiTabDragStyle.Default;
				if ( value == MdiTabDragStyle.Default && null != this.managerSettings )
					value = this.managerSettings.AllowDrag;

				return value == MdiTabDragStyle.Default ? MdiTabDragStyle.WithinAndAcrossGroups : value;
			}
		}
	}

	#endregion // MdiTabSettings

	#region MdiTabGroupSettings

	/// <summary>Settings of tab groups: of one group, or of all the groups of a manager.</summary>
	[Serializable]
	public class MdiTabGroupSettings
	{
		private DefaultableBoolean allowDrop = DefaultableBoolean.Default;

		[NonSerialized] private object owner;

		[field: NonSerialized]
		public event SubObjectPropChangeEventHandler SubObjectPropChanged;

		/// <summary>Whether tabs of other groups may be moved into the group.</summary>
		public DefaultableBoolean AllowDrop
		{
			get { return this.allowDrop; }
			set
			{
				if ( this.allowDrop == value )
					return;

				this.allowDrop = value;

				if ( null != this.SubObjectPropChanged )
					this.SubObjectPropChanged( new PropChangeInfo( this, TabbedMdiPropertyIds.AllowDrop, null ) );
			}
		}

		internal void InitializeOwner( object owner )
		{
			this.owner = owner;
		}

		/// <summary>Takes over the values of other settings.</summary>
		internal void InitializeFrom( MdiTabGroupSettings source )
		{
			this.AllowDrop = null != source ? source.allowDrop : DefaultableBoolean.Default;
		}

		internal bool ShouldSerialize()
		{
			return this.allowDrop != DefaultableBoolean.Default;
		}

		internal void Reset()
		{
			this.InitializeFrom( null );
		}
	}

	/// <summary>The tab group settings that apply: the group's own, then the manager's, then the defaults.</summary>
	public class MdiTabGroupSettingsResolved
	{
		private MdiTabGroupSettings settings;
		private MdiTabGroupSettings managerSettings;

		internal MdiTabGroupSettingsResolved( MdiTabGroupSettings settings, MdiTabGroupSettings managerSettings )
		{
			this.settings = settings;
			this.managerSettings = managerSettings;
		}

		public bool AllowDrop
		{
			get
			{
				DefaultableBoolean value = null != this.settings ? this.settings.AllowDrop : DefaultableBoolean.Default;
				if ( value == DefaultableBoolean.Default && null != this.managerSettings )
					value = this.managerSettings.AllowDrop;

				return value != DefaultableBoolean.False;
			}
		}
	}

	#endregion // MdiTabGroupSettings
}
