namespace Dalriza.Common.Win32
{
	/// <summary>
	/// Flags of PlaySound (mmsystem.h).
	/// </summary>
	[System.Flags]
	public enum PlaySoundFlags
	{
		SND_SYNC		= 0x0000,
		SND_ASYNC		= 0x0001,
		SND_NODEFAULT	= 0x0002,
		SND_MEMORY		= 0x0004,
		SND_LOOP		= 0x0008,
		SND_NOSTOP		= 0x0010,
		SND_PURGE		= 0x0040,
		SND_NOWAIT		= 0x2000,
		SND_ALIAS		= 0x10000,
		SND_FILENAME	= 0x20000,
		SND_RESOURCE	= 0x40004,
	}
}
