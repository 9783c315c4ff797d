using System;
using System.Collections;
using Dalriza.SDB;
using Dalriza.SDB.Sequence;

/// <summary>
/// An action that a lifeline carries out, shown as a box on its lifeline.
/// </summary>
public class ActionElement : ElementBase
{
	public ActionElement()
	{
	}
}
