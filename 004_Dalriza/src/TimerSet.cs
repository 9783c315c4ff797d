using System;
using System.Collections;
using Dalriza.SDB;
using Dalriza.SDB.Sequence;

/// <summary>
/// A timer started on a lifeline.
/// </summary>
public class TimerSet : ElementBase
{
	public TimerSet()
	{
	}
}
