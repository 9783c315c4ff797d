// Stands in for the control suite's UltraComponentControlManagerBase (Infragistics.Win): the base of components
// that create and manage controls on a form (the tabbed MDI manager derives from it). Owned by the mdi worktree.
using System;
using System.ComponentModel;
using System.Windows.Forms;
using Infragistics.Shared;

namespace Infragistics.Win
{
	/// <summary>
	/// A component that manages controls: it keeps the shared state of those controls (enabled, visible,
	/// cursor, flat mode, themes, alpha blending), batches updates, and reports property changes.
	/// </summary>
	public abstract partial class UltraComponentControlManagerBase : Component
	{
		private bool enabled = true;
		private bool visible = true;
		private int updateCount;
		private bool isDisposing;
		private Cursor cursor;
		private bool flatMode;
		private bool supportThemes = true;
		private AlphaBlendMode alphaBlendMode = AlphaBlendMode.Optimized;
		private SubObjectPropChangeEventHandler subObjectPropChangeHandler;

		protected UltraComponentControlManagerBase()
		{
		}

		protected UltraComponentControlManagerBase( IContainer container ) : this()
		{
			if ( null != container )
				container.Add( this );
		}

		/// <summary>Raised after a property of the component or of one of its sub objects changed.</summary>
		public event EventHandler<Infragistics.Shared.PropertyChangedEventArgs> PropertyChanged;

		/// <summary>Whether the managed controls are enabled.</summary>
		[DefaultValue( true )]
		public virtual bool Enabled
		{
			get { return this.enabled; }
			set
			{
				if ( this.enabled == value )
					return;

				this.enabled = value;
				this.ChangeControlsEnabledState();
			}
		}

		/// <summary>Whether the managed controls are visible.</summary>
		[DefaultValue( true )]
		public virtual bool Visible
		{
			get { return this.visible; }
			set
			{
				if ( this.visible == value )
					return;

				this.visible = value;
				this.ChangeControlsVisibleState();
			}
		}

		/// <summary>The cursor over the managed controls (null: the default cursor).</summary>
		public Cursor Cursor
		{
			get { return this.cursor; }
			set
			{
				if ( this.cursor == value )
					return;

				this.cursor = value;
				this.InvalidateControls();
			}
		}

		public void ResetCursor()
		{
			this.Cursor = null;
		}

		[DefaultValue( false )]
		public bool FlatMode
		{
			get { return this.flatMode; }
			set
			{
				if ( this.flatMode == value )
					return;

				this.flatMode = value;
				this.DirtyChildElements();
			}
		}

		[DefaultValue( true )]
		public bool SupportThemes
		{
			get { return this.supportThemes; }
			set
			{
				if ( this.supportThemes == value )
					return;

				this.supportThemes = value;
				this.DirtyChildElements();
			}
		}

		[DefaultValue( AlphaBlendMode.Optimized )]
		public AlphaBlendMode AlphaBlendMode
		{
			get { return this.alphaBlendMode; }
			set
			{
				if ( this.alphaBlendMode == value )
					return;

				this.alphaBlendMode = value;
				this.InvalidateControls();
			}
		}

		/// <summary>True between BeginUpdate and the matching EndUpdate.</summary>
		[Browsable( false )]
		public bool IsUpdating
		{
			get { return this.updateCount > 0; }
		}

		/// <summary>True while the component is being disposed.</summary>
		protected bool IsDisposing
		{
			get { return this.isDisposing; }
		}

		/// <summary>Holds off painting and layout of the managed controls until EndUpdate.</summary>
		public virtual void BeginUpdate()
		{
			this.updateCount++;
		}

		public void EndUpdate()
		{
			this.EndUpdate( true );
		}

		/// <summary>Ends one BeginUpdate; the last one invalidates the controls when asked.</summary>
		public virtual void EndUpdate( bool invalidate )
		{
			if ( this.updateCount > 0 )
				this.updateCount--;

			if ( this.updateCount == 0 && invalidate )
				this.InvalidateControls();
		}

		/// <summary>The handler that sub objects call when one of their properties changes.</summary>
		protected SubObjectPropChangeEventHandler SubObjectPropChangeHandler
		{
			get
			{
				if ( null == this.subObjectPropChangeHandler )
					this.subObjectPropChangeHandler = new SubObjectPropChangeEventHandler( this.OnSubObjectPropChanged );

				return this.subObjectPropChangeHandler;
			}
		}

		/// <summary>A sub object changed: report it as a change of this component.</summary>
		protected virtual void OnSubObjectPropChanged( PropChangeInfo propChange )
		{
			this.OnPropertyChanged( new Infragistics.Shared.PropertyChangedEventArgs( propChange ) );
		}

		/// <summary>Reports a change of one of this component's own properties.</summary>
		protected void NotifyPropChange( object propId )
		{
			this.OnPropertyChanged( new Infragistics.Shared.PropertyChangedEventArgs( new PropChangeInfo( this, propId, null ) ) );
		}

		protected virtual void OnPropertyChanged( Infragistics.Shared.PropertyChangedEventArgs e )
		{
			EventHandler<Infragistics.Shared.PropertyChangedEventArgs> handler = this.PropertyChanged;
			if ( null != handler )
				handler( this, e );
		}

		protected virtual void OnBeginInit()
		{
		}

		protected virtual void OnEndInit()
		{
		}

		/// <summary>Repaints the managed controls.</summary>
		protected abstract void InvalidateControls();

		/// <summary>Rebuilds the drawing of the managed controls.</summary>
		protected abstract void DirtyChildElements();

		/// <summary>Shows or hides the managed controls after Visible changed.</summary>
		protected abstract void ChangeControlsVisibleState();

		/// <summary>Enables or disables the managed controls after Enabled changed.</summary>
		protected abstract void ChangeControlsEnabledState();

		protected override void Dispose( bool disposing )
		{
			this.isDisposing = true;
			try
			{
				base.Dispose( disposing );
			}
			finally
			{
				this.isDisposing = false;
			}
		}
	}
}
