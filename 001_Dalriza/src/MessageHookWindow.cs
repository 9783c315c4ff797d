using System;
using System.Windows.Forms;

/// <summary>
/// Native window that passes its messages to a handler before default processing
/// </summary>
internal sealed class MessageHookWindow : System.Windows.Forms.NativeWindow, IDisposable
{
	public delegate void MessageHookHandler(ref Message msg, ref bool messageHandled);

	private IntPtr _ownerHandle;
	private MessageHookHandler _callback;

	public MessageHookHandler MessageHandler
	{
		get { return _callback; }
		set { _callback = value; }
	}

	~MessageHookWindow()
	{
		Dispose( false );
	}

	public void Dispose()
	{
		Dispose( true );
		GC.SuppressFinalize( this );
	}

	private void Dispose( bool disposing )
	{
		if ( Handle != IntPtr.Zero )
			DestroyHandle();

		_callback = null;
	}

	protected override void WndProc( ref Message m )
	{
		if ( _callback != null )
		{
			bool handled = false;

			_callback( ref m, ref handled );

			if ( handled )
				return;
		}

		base.WndProc( ref m );
	}


}
