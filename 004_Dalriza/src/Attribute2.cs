using System;
using System.Collections;
using Dalriza.SDB;
using Dalriza.SDB.Sequence;

/// <summary>
/// An attribute (a state or value) shown on a lifeline.
/// </summary>
public class Attribute2 : ElementBase
{
	public Attribute2()
	{
	}
}
