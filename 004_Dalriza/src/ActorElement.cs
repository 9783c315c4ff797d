using System;
using System.Collections;
using Dalriza.SDB;
using Dalriza.SDB.Sequence;

/// <summary>
/// An actor lifeline.
/// </summary>
public class ActorElement : ElementData
{
	public ActorElement()
	{
	}
}
