using System;
using System.Drawing;
using System.Runtime.Serialization;
using System.Windows.Forms;
using Infragistics.Shared;
using Infragistics.Win.UltraWinTabs;

namespace Infragistics.Win.UltraWinTabbedMdi
{
	/// <summary>
	/// The tab of an MDI child form. Its owner is the tab group that shows it, or the manager when the tab
	/// is hidden, or nothing once it is released.
	/// </summary>
	[Serializable]
	public class MdiTab : ITabItem, ISerializable, IDisposable
	{
		#region Members

		[NonSerialized] private object owner;
		[NonSerialized] private Form mdiChild;
		[NonSerialized] private bool disposed;

		private object persistedInfo;
		private MdiTabSettings settings;

		// The form's own settings, kept while the form is shown as a tab.
		[NonSerialized] private bool isFormInitialized;
		[NonSerialized] private FormBorderStyle formBorderStyle;
		[NonSerialized] private FormWindowState formWindowState;
		[NonSerialized] private Rectangle formBounds;

		#endregion // Members

		#region Constructors

		internal MdiTab( Form form )
		{
			this.mdiChild = form;
		}

		protected MdiTab( SerializationInfo info, StreamingContext context )
		{
			foreach ( SerializationEntry entry in info )
			{
				switch ( entry.Name )
				{
					case "PersistedInfo":
						this.persistedInfo = entry.Value;
						break;
					case "Settings":
						this.settings = (MdiTabSettings)entry.Value;
						break;
				}
			}
		}

		public virtual void GetObjectData( SerializationInfo info, StreamingContext context )
		{
			if ( null != this.persistedInfo )
				info.AddValue( "PersistedInfo", this.persistedInfo );

			if ( null != this.settings && this.settings.ShouldSerialize() )
				info.AddValue( "Settings", this.settings );
		}

		#endregion // Constructors

		#region Properties

		/// <summary>The MDI child form the tab shows.</summary>
		public Form Form { get { return this.mdiChild; } }

		internal Form MdiChild
		{
			get { return this.mdiChild; }
			set
			{
				if ( this.mdiChild == value )
					return;

				this.mdiChild = value;
				this.isFormInitialized = false;
			}
		}

		/// <summary>The tab group that shows the tab; null for a hidden tab.</summary>
		public MdiTabGroup TabGroup { get { return this.owner as MdiTabGroup; } }

		/// <summary>The manager the tab belongs to.</summary>
		public UltraTabbedMdiManager Manager
		{
			get
			{
				MdiTabGroup tabGroup = this.TabGroup;
				return null != tabGroup ? tabGroup.Manager : this.owner as UltraTabbedMdiManager;
			}
		}

		/// <summary>The position of the tab in its tab group, or among the hidden tabs.</summary>
		public int Index
		{
			get
			{
				MdiTabGroup tabGroup = this.TabGroup;
				if ( null != tabGroup )
					return tabGroup.Tabs.IndexOf( this );

				UltraTabbedMdiManager manager = this.Manager;
				return null != manager && manager.HasHiddenTabs ? manager.HiddenTabs.IndexOf( this ) : -1;
			}
		}

		/// <summary>The text of the tab: the form's caption.</summary>
		public string Text
		{
			get { return null != this.mdiChild ? this.mdiChild.Text : string.Empty; }
		}

		/// <summary>Information kept with the tab when the layout is saved, so that a load can find the tab's form again.</summary>
		public object PersistedInfo
		{
			get { return this.persistedInfo; }
			set { this.persistedInfo = value; }
		}

		/// <summary>The tab's own settings; what it leaves at default comes from the manager's TabSettings.</summary>
		public MdiTabSettings Settings
		{
			get
			{
				if ( null == this.settings )
					this.settings = new MdiTabSettings();

				return this.settings;
			}
		}

		/// <summary>The settings that apply to the tab.</summary>
		public MdiTabSettingsResolved SettingsResolved
		{
			get
			{
				UltraTabbedMdiManager manager = this.Manager;
				return new MdiTabSettingsResolved( this.settings, null != manager ? manager.TabSettings : null );
			}
		}

		/// <summary>The form as a custom tab, when it is one.</summary>
		public ICustomMdiTab CustomMdiTab { get { return this.mdiChild as ICustomMdiTab; } }

		public bool IsCustomTab { get { return null != this.CustomMdiTab; } }

		/// <summary>True when the tab has a form that is shown.</summary>
		public bool IsFormVisible
		{
			get { return null != this.mdiChild && !this.mdiChild.IsDisposed && this.mdiChild.Visible; }
		}

		/// <summary>True once the form has been set up to show as a tab.</summary>
		public bool IsFormInitialized { get { return this.isFormInitialized; } }

		/// <summary>True when the tab can become the active tab.</summary>
		public bool CanActivate
		{
			get
			{
				UltraTabbedMdiManager manager = this.Manager;
				return null != this.TabGroup && null != manager && manager.Enabled && this.IsFormVisible && this.mdiChild.Enabled;
			}
		}

		public bool Disposed { get { return this.disposed; } }

		bool ITabItem.Visible { get { return this.IsFormVisible; } }

		#endregion // Properties

		#region Methods

		internal void InitializeOwner( object owner )
		{
			this.owner = owner;
		}

		/// <summary>Makes the tab the selected tab of its group and its form the active MDI child.</summary>
		public void Activate()
		{
			if ( !this.CanActivate )
				return;

			this.Manager.ActivateTab( this );
		}

		/// <summary>Closes the tab's form; the manager then removes the tab.</summary>
		public void Close()
		{
			if ( null != this.mdiChild && !this.mdiChild.IsDisposed )
				this.mdiChild.Close();
		}

		/// <summary>Sets the form up to fill its tab group's form area: no caption or border, normal state.</summary>
		internal void InitializeFormSettings()
		{
			Form form = this.mdiChild;
			if ( null == form || form.IsDisposed )
				return;

			if ( !this.isFormInitialized )
			{
				this.formBorderStyle = form.FormBorderStyle;
				this.formWindowState = form.WindowState;
				this.formBounds = form.WindowState == FormWindowState.Normal ? form.Bounds : form.RestoreBounds;
				this.isFormInitialized = true;
			}

			if ( form.WindowState != FormWindowState.Normal )
				form.WindowState = FormWindowState.Normal;

			if ( form.FormBorderStyle != FormBorderStyle.None )
				form.FormBorderStyle = FormBorderStyle.None;

			if ( this.IsCustomTab )
				this.CustomMdiTab.IsMdiTab = true;
		}

		/// <summary>Gives the form back the settings it had before it was shown as a tab.</summary>
		internal void RestoreTabFormSettings()
		{
			Form form = this.mdiChild;
			if ( !this.isFormInitialized )
				return;

			this.isFormInitialized = false;

			if ( null == form || form.IsDisposed || form.Disposing )
				return;

			form.FormBorderStyle = this.formBorderStyle;
			form.Bounds = this.formBounds;
			form.WindowState = this.formWindowState;
		}

		public void Dispose()
		{
			this.disposed = true;
			this.mdiChild = null;
			this.owner = null;
		}

		public override string ToString()
		{
			return this.Text;
		}

		#endregion // Methods
	}
}
