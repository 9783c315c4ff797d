using System;
using System.Collections;
using Dalriza.SDB;
using Dalriza.SDB.Sequence;

/// <summary>
/// An element that sits on one lifeline (activation, creation, end).
/// </summary>
public class EndpointElement2 : ElementBase
{
	public EndpointElement2()
	{
	}
}
