using System;
using System.Collections;
using Dalriza.SDB;
using Dalriza.SDB.Sequence;

/// <summary>
/// A state a lifeline enters at this point of the body.
/// </summary>
public class LifelineDefinition : ElementBase
{
	public LifelineDefinition()
	{
	}
}
