using System;
using System.Collections;
using Dalriza.SDB;
using Dalriza.SDB.Sequence;

/// <summary>
/// A double bar across the diagram (a break in time).
/// </summary>
public class BarElement : ElementBase
{
	public BarElement()
	{
	}
}
