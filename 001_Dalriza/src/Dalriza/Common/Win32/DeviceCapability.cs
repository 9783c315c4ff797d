namespace Dalriza.Common.Win32
{
	/// <summary>
	/// Device capability indexes of GetDeviceCaps (wingdi.h).
	/// </summary>
	public enum DeviceCapability
	{
		HORZSIZE		= 4,
		VERTSIZE		= 6,
		HORZRES			= 8,
		VERTRES			= 10,
		BITSPIXEL		= 12,
		LOGPIXELSX		= 88,
		LOGPIXELSY		= 90,
		PHYSICALWIDTH	= 110,
		PHYSICALHEIGHT	= 111,
		PHYSICALOFFSETX	= 112,
		PHYSICALOFFSETY	= 113,
	}
}
