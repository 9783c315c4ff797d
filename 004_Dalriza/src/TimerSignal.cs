using System;
using System.Collections;
using Dalriza.SDB;
using Dalriza.SDB.Sequence;

/// <summary>
/// A timer that runs out on a lifeline.
/// </summary>
public class TimerSignal : ElementBase
{
	public TimerSignal()
	{
	}
}
