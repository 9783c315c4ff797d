using System;

/// <summary>
/// The appearance of a timer (set, reset, signal) and its symbol.
/// </summary>
[Serializable]
public class TimerAppearance : ElementBase.Appearance2
{
}
