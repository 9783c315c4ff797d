using System.Windows.Forms;

/// <summary>
/// A window told how a two-key shortcut (a chord) is going.
/// </summary>
public interface ChordNotifier
{
	void NotifyWaitingForChordCompletion(string firstText, Keys first);
	void NotifyChordCompleted();
	void NotifyChordNotFound(string firstText, string secondText, Keys first, Keys second);
}
