/// <summary>
/// Whether a two-key shortcut (a chord) is half typed.
/// </summary>
public class ChordState
{
	private static bool waiting;

	private ChordState()
	{
	}

	/// <summary>True while the first key of a chord has been typed and the second is awaited.</summary>
	public static bool Waiting
	{
		get { return waiting; }
		set { waiting = value; }
	}

	/// <summary>Plays the system sound that answers a key (a type-ahead search found nothing).</summary>
	public static void PlaySuccessSound()
	{
		System.Media.SystemSounds.Beep.Play();
	}

	/// <summary>Ends a chord, whether it completed or not.</summary>
	public static void Reset()
	{
		waiting = false;
	}
}
