using System;
using System.Collections;
using Dalriza.SDB;
using Dalriza.SDB.Sequence;

/// <summary>
/// A timer stopped on a lifeline.
/// </summary>
public class TimerReset : ElementBase
{
	public TimerReset()
	{
	}
}
