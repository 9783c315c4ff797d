using System;
using System.Xml.Serialization;
using System.Windows.Forms;

public struct MessageState
{
	private int msg;
	private IntPtr hwnd;
	private IntPtr wparam;
	private IntPtr lparam;

	public void Capture(ref System.Windows.Forms.Message msg)
	{
		this.msg	= msg.Msg;
		this.hwnd	= msg.HWnd;
		this.wparam = msg.WParam;
		this.lparam = msg.LParam;
	}

	public int Msg
	{
		get { return this.msg; }
	}
	public IntPtr HWND
	{
		get { return this.hwnd; }
	}
	public IntPtr WParam
	{
		get { return this.wparam; }
	}
	public IntPtr LParam
	{
		get { return this.lparam; }
	}

}
