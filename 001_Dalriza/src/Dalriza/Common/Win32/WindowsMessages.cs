namespace Dalriza.Common.Win32
{
	/// <summary>
	/// Window message numbers (winuser.h) that the program reads or sends.
	/// </summary>
	public enum WindowsMessages
	{
		WM_SETREDRAW	= 0x000B,
		WM_KEYDOWN		= 0x0100,
		WM_KEYUP		= 0x0101,
		WM_CHAR			= 0x0102,
		WM_SYSKEYDOWN	= 0x0104,
		WM_SYSKEYUP		= 0x0105,
		WM_MOUSEMOVE	= 0x0200,
		WM_LBUTTONDOWN	= 0x0201,
		WM_LBUTTONUP	= 0x0202,
		WM_USER			= 0x0400,
	}
}
