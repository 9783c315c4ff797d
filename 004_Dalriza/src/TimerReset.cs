/// <summary>
/// A timer stopped on a lifeline (Source).
/// </summary>
public class TimerReset : TimerElement
{
	public TimerReset()
	{
	}
}
