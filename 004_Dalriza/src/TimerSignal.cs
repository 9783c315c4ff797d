/// <summary>
/// A timer that runs out on a lifeline (Source).
/// </summary>
public class TimerSignal : TimerElement
{
	public TimerSignal()
	{
	}
}
