using System;
using System.Collections;
using Dalriza.SDB;
using Dalriza.SDB.Sequence;

/// <summary>
/// A value shown on a lifeline.
/// </summary>
public class ValueElement : ElementBase
{
	public ValueElement()
	{
	}
}
