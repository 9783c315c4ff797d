using System;
using System.Windows.Forms;

/// <summary>
/// Wrapper for the UltraDropDownButton
/// </summary>
public class AutoSizeDropDownButton : Infragistics.Win.Misc.UltraDropDownButton, IAutoSizeHost
{
	private PopupTracker _menuController;
	private DataTipWindow _toolTip;
	private System.Windows.Forms.Timer _processTimer;
	private int _spring = Int32.MaxValue;

	public AutoSizeDropDownButton()
	{
		this.WrapText = false;
		this.Appearance.TextTrimming = Infragistics.Win.TextTrimming.EllipsisCharacter;

		_menuController = new PopupTracker(this);
		this.UseMnemonic = false;

		_menuController.SetWndProcHandler( new EventHandler( _menuController_PopupActivated ) );
		_menuController.SetPopupDeactivatedHandler( new EventHandler( _menuController_PopupDeactivated ) );
	}

	public virtual void Spring( int toWidth )
	{
		_spring = toWidth;

		int r = toWidth;

		System.Drawing.Size s = this.PreferredSize;

		if ( r > s.Width )
		{
			this.AutoSize = true;
		}
		else
		{
			this.AutoSize = false;
			this.Width =  toWidth;
		}
	}

	protected override void OnDroppingDown(System.ComponentModel.CancelEventArgs e)
	{
		base.OnDroppingDown (e);
	
		if ( ! e.Cancel )
		{
			if ( _processTimer == null )
			{
				_processTimer = new System.Windows.Forms.Timer();
				_processTimer.Tick += new System.EventHandler(_processTimer_Tick);

			}
			_processTimer.Interval = 10;
			_processTimer.Start();
		}
	}

	protected override void OnTextChanged(EventArgs e)
	{
		base.OnTextChanged (e);

		if ( ! this.AutoSize )
		{
			System.Drawing.Size s = this.PreferredSize;
			if ( s.Width < _spring )
			{
				this.AutoSize = true;
				_menuController.ShowToolTops( false );
			}
			else
			{
				this.Width = Math.Min( this.PreferredSize.Width, _spring );
			}
		}
		else
		{
			if ( this.Width > _spring || this.PreferredSize.Width > _spring)
			{
				_menuController.ShowToolTops( true );

				this.AutoSize = false;
				this.Width = _spring;
			}
		}
	}
	

	protected override void OnResize(EventArgs e)
	{
		base.OnResize (e);
		System.Drawing.Size s = this.PreferredSize;

		if ( s.Width > this.Width )
			_menuController.ShowToolTops( true );
		else
			_menuController.ShowToolTops( false );

	}

	protected override void Dispose( bool disposing )
	{
		if( disposing )
		{
			if(_menuController != null)
			{
				_menuController.Dispose();
				_menuController = null;
			}

			if ( _toolTip != null )
			{
				_toolTip.Dispose();
				_toolTip = null;
			}
			if ( _processTimer != null )
			{
				_processTimer.Dispose();
				_processTimer = null;
			}
		}
		base.Dispose( disposing );
	}

	private void _menuController_PopupActivated(object sender, EventArgs e)
	{
		if ( _toolTip == null )
		{
			_toolTip = new DataTipWindow( this );
			_toolTip.Delay = 250;
		}

		_toolTip.TipWidth = this.Width;
		_toolTip.ScreenLocation = this.PointToScreen(new System.Drawing.Point(0,0));
		_toolTip.TipText = this.Text;

		_toolTip.Show();
	}

	private void _menuController_PopupDeactivated(object sender, EventArgs e)
	{
		if ( _toolTip != null )
		{
			_toolTip.Hide();
		}
	}

	private void _processTimer_Tick(object sender, EventArgs e)
	{
		// kill us off quick.  the point of this timer is to give the popup menu
		// control a chance to respond to the DroppingDown message.
		if ( _processTimer != null )
		{
			if ( _processTimer.Enabled )
			{
				try
				{
					_processTimer.Stop();
				}
				catch 
				{
				}
			}

			_processTimer.Dispose();
			_processTimer = null;
		}

		if ( this.IsDroppedDown )
		{
			if ( this.PopupItemProvider is Infragistics.Win.Misc.UltraPopupControlContainer )
			{
				Control popControl = ((Infragistics.Win.Misc.UltraPopupControlContainer)this.PopupItemProvider).PopupControl;
				if ( popControl != null && popControl.Visible )
				{
					popControl.Focus();
				}
			}
		}
	}
}
