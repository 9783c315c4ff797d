using System;
using System.Runtime.InteropServices;
using System.Security;
using System.ComponentModel;
using System.Windows.Forms;
using Dalriza.Common.DDE;
using Dalriza.Common.Win32;

/// <summary>
/// Wrappers around native Windows API calls.
/// </summary>
public class WindowsApi
{
	[SuppressUnmanagedCodeSecurity]
	protected class NativeImports
	{
		#region Scroll Stuff

		[StructLayout(LayoutKind.Sequential)]
		public struct ScrollRect
		{
			public int Left;
			public int Top;
			public int Right;
			public int Bottom;
		}

		#endregion Scroll Stuff

		#region User32

		[DllImport("user32.dll") ]
		public static extern int ScrollWindow(IntPtr hWnd,
			int XAmount,
			int YAmount,
			ref ScrollRect lpRect,
			ref ScrollRect lpClipRect);

		#endregion User32

		#region Kernel32

		[DllImport( "Kernel32.dll", SetLastError=true )]
		public static extern ushort GlobalAddAtom( string lpString );

		[DllImport("Kernel32.dll")]
		public static extern void GlobalDeleteAtom( ushort nAtom );

		[DllImport( "Kernel32.dll", SetLastError=true )]
		public static extern IntPtr GlobalLock( IntPtr handle );

		[DllImport( "Kernel32.dll", SetLastError=true )]
		public static extern bool GlobalUnlock( IntPtr handle );

		#endregion Kernel32

		#region User32

		[DllImport("User32.dll")]
		public static extern bool IsWindowUnicode( IntPtr hWnd );

		[DllImport("User32.dll")]
		public static extern IntPtr PackDDElParam( int msg, IntPtr uiLo, IntPtr uiHi );
    
		[DllImport("User32.dll")]
		public static extern bool UnpackDDElParam( int msg, IntPtr lParam, out IntPtr uiLo, out IntPtr uiHi );
    
		[DllImport("User32.dll")]
		public static extern bool FreeDDElParam( int msg, IntPtr lParam );

		[DllImport( "User32.dll", SetLastError=true )]
		public static extern IntPtr SendMessageTimeout(
			IntPtr hWnd, 
			int Msg, 
			IntPtr wParam, 
			IntPtr lParam, 
			uint fuFlags, 
			uint uTimeout,
			out IntPtr lpdwResult );

		[DllImport( "User32.dll", SetLastError=true )]
		public static extern bool PostMessage( 
			IntPtr hWnd, 
			int Msg, 
			IntPtr wParam, 
			IntPtr lParam );

		#endregion User32

		#region Shell32

		[DllImport("Shell32.dll")]
		public static extern void SHChangeNotify(
			long wEventId, 
			uint uFlags, 
			IntPtr dwItem1, 
			IntPtr dwItem2 );

		#endregion Shell32
		
		#region Clip board

		[DllImport("User32.dll")]
		public static extern bool OpenClipboard(IntPtr hWndNewOwner);
		[DllImport("User32.dll")]
		public static extern bool CloseClipboard();
		[DllImport("User32.dll")]
		public static extern bool EmptyClipboard();
		[DllImport("User32.dll")] 
		public static extern IntPtr SetClipboardData(uint uFormat, IntPtr hMem);
		
		#endregion Clip Board

		#region Gdi32

		//GetDeviceCaps
		[DllImport("Gdi32.dll")]
		public static extern int GetDeviceCaps(
			IntPtr hdc, // handle to DC
			int nIndex  // index of capability
			);

		#endregion Gdi32

		#region User32

		[DllImport("User32.dll")]
		public static extern bool MessageBeep(
			uint uType  // sound type
			);

		[DllImport("User32.dll")]
		public static extern bool FlashWindow(
			IntPtr hwnd,  // handle to window to be flashed
			bool bInvert  // flash status
			);

		#endregion User32

		#region winmm
		// PlaySound
		[DllImport("Winmm.dll")]
		public static extern bool PlaySound(
			string pszSound,   // sound file name
			IntPtr hmod,  // resource DLL module handle
			long fdwSound   // play/load option
			);

		#endregion winmm

		#region mscoree
		[DllImport("mscoree.dll", CharSet=CharSet.Unicode)]
		public static extern bool StrongNameSignatureVerificationEx(
			[MarshalAs( UnmanagedType.LPWStr )]string wszFilePath, 
			bool fForceVerification, 
			ref bool pfWasVerified ); 
		#endregion mscoree
		
		#region MSVCRT
		[DllImport("msvcrt.dll")]
		public static extern int _controlfp( int a, int b ); 
		#endregion MSVCRT

		[DllImport("Kernel32.dll")]
		public static extern bool GetVolumeInformation( string RootPathName, 
			IntPtr VolumeNameBuffer, int VolumeNameSize, 
			ref int VolumeSerialNumber, ref int MaximumComponentLength, 
			ref int FileSystemFlags, IntPtr FileSystemNameBuffer, int FileSystemNameSize );
	}


	public static bool ScrollControl( System.Windows.Forms.Control control, int dx, int dy )
	{
		NativeImports.ScrollRect lpRect = new  NativeImports.ScrollRect();

		lpRect.Left = 0;
		lpRect.Top = 0;
		
		lpRect.Right = control.ClientRectangle.Width;
		lpRect.Bottom = control.ClientRectangle.Height;
		
		int res = NativeImports.ScrollWindow( control.Handle, dx, dy, ref lpRect, ref lpRect );

		return true;
	}

	public static ushort AddGlobalAtom( string s )
	{
		ushort res = NativeImports.GlobalAddAtom( s );
		if ( res == 0 )
			throw new Win32Exception();
		return res;
	}

	public static void DeleteGlobalAtom( ushort atom )
	{
		NativeImports.GlobalDeleteAtom( atom );
	}

	public static IntPtr LockGlobalMemory( IntPtr handle )
	{
		IntPtr ret = NativeImports.GlobalLock( handle );
		if ( ret == IntPtr.Zero  )
			throw new Win32Exception();

		return ret;
	}

	public static void UnlockGlobalMemory( IntPtr handle )
	{
		bool res = NativeImports.GlobalUnlock( handle );
		if ( ! res && Marshal.GetLastWin32Error() != 0 )
			throw new Win32Exception();
	}

	public static IntPtr PackDdeParam( int msg, IntPtr uiLo, IntPtr uiHi )
	{
		return NativeImports.PackDDElParam( msg, uiLo, uiHi );
	}

	public static void UnpackDdeParam( int msg, IntPtr lParam, out IntPtr uiLo, out IntPtr uiHi )
	{
		bool res = NativeImports.UnpackDDElParam( msg, lParam, out uiLo, out uiHi ); 
		if ( ! res )
			throw new DDEException( StringTable.GetString( "Native_Method.unpack_d_de_lparam" ) );
	}

	public static void FreeDdeParam( int msg, IntPtr lParam )
	{
		bool res = NativeImports.FreeDDElParam( msg, lParam ); 
		if ( ! res )
			throw new DDEException( StringTable.GetString( "Native_Method.unpack_d_de_lparam" ) );
	}


	public static IntPtr SendMessageWithTimeout(
		IntPtr hWnd, 
		WindowsMessages Msg, 
		IntPtr wParam, 
		IntPtr lParam,
		bool preventHang )
	{
		const int timeout = 3000;
		const uint SMTO_ABORTIFHUNG = 0x0002;
		const uint SMTO_NOTIMEOUTIFNOTHUNG = 0x0008;

		uint timeoutFlags  = 
			SMTO_NOTIMEOUTIFNOTHUNG | 
			SMTO_ABORTIFHUNG;
		IntPtr lpdwResult;

		IntPtr hr = NativeImports.SendMessageTimeout(
			hWnd,
			(int) Msg,
			wParam,
			lParam,
			timeoutFlags,
			timeout,
			out lpdwResult  );

		if ( hr == IntPtr.Zero && Marshal.GetLastWin32Error() != 0 )
			throw new Win32Exception();

		return lpdwResult;						
	}

	public static void PostMessageQuietly( 
		IntPtr hWnd, 
		WindowsMessages Msg, 
		IntPtr wParam, 
		IntPtr lParam )
	{
		try
		{
			PostMessage( hWnd, Msg, wParam, lParam );
		}
		catch( System.ComponentModel.Win32Exception)
		{
			//  assume this means that the other program just isnt running yet
		}
	}

	public static void PostMessage( 
		IntPtr hWnd, 
		WindowsMessages Msg, 
		IntPtr wParam, 
		IntPtr lParam )
	{
		bool res = 	NativeImports.PostMessage( hWnd, (int) Msg, wParam, lParam );

		if ( ! res )
			throw new Win32Exception();
	}

	public static void NotifyShellChange()
	{
		const uint SHCNF_IDLIST = 0x00000000;
		const int SHCNE_ASSOCCHANGED = 0x08000000;

		try
		{
			NativeImports.SHChangeNotify( SHCNE_ASSOCCHANGED, SHCNF_IDLIST, IntPtr.Zero, IntPtr.Zero );
		}
		catch
		{
		}
	}

	public static void OpenClipboard()
	{
		bool res = NativeImports.OpenClipboard( IntPtr.Zero );
		if ( ! res )
			throw new Win32Exception();
	}

	public static void CloseClipboard()
	{
		bool res = NativeImports.CloseClipboard();
		if ( ! res )
			throw new Win32Exception();
	}

	public static void EmptyClipboard()
	{
		bool res = NativeImports.EmptyClipboard();
		if ( ! res )
			throw new Win32Exception();
	}

	public static IntPtr SetClipboardData(uint uFormat, IntPtr hMem)
	{
		return NativeImports.SetClipboardData( uFormat, hMem );
	}
	
	public static int GetDeviceCaps( IntPtr hdc, DeviceCapability capability )
	{
		return NativeImports.GetDeviceCaps( hdc, (int) capability );
	}

	/// <summary>
	/// Plays a sound.
	/// </summary>
	/// <param name="filename">The name of a sound file or system sound.</param>
	/// <param name="flags">Settings for play.</param>
	public static bool PlaySound( string filename, PlaySoundFlags flags )
	{
		return NativeImports.PlaySound( filename, IntPtr.Zero, (long) flags );
	}

	public static int GetVolumeSerialNumber( string drive ) 
	{
		int serialNum=0, maxPath=0,flags=0;
		NativeImports.GetVolumeInformation( drive, IntPtr.Zero,0, ref serialNum, ref maxPath, ref flags,IntPtr.Zero,0);
		return serialNum;
	}


	public static void MessageBeep( MessageBeepType beepType )
	{
		NativeImports.MessageBeep( (uint) beepType );
	}

	public static bool FlashWindow( Control window, bool invertStatus )
	{
		return NativeImports.FlashWindow( window.Handle, invertStatus );
	}


	/// <summary>
	/// Change the floating point control settings
	/// </summary>
	public static void ControlFloatingPoint(int enumControlB, int enumControlMaskB)
	{
		NativeImports._controlfp(enumControlB, enumControlMaskB);
	}

	/// <summary>
	/// Checks the strong name signature of the assembly at the given path.
	/// </summary>
	public static bool VerifyStrongName( string assemblyPath, bool forceVerification )
	{
		bool verified = false;
		return NativeImports.StrongNameSignatureVerificationEx( assemblyPath, forceVerification, ref verified );
	}

	/// <summary>
	/// Checks the strong name signature of the assembly at the given path.
	/// </summary>
	public static bool VerifyStrongNameAlternate( string assemblyPath, bool forceVerification )
	{
		bool verified = false;
		return NativeImports.StrongNameSignatureVerificationEx( assemblyPath, forceVerification, ref verified );
	}
}
