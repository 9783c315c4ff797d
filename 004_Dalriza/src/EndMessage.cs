using System;
using System.Collections;
using Dalriza.SDB;
using Dalriza.SDB.Sequence;

/// <summary>
/// The end of a lifeline.
/// </summary>
public class EndMessage : MessageBase
{
	public EndMessage()
	{
	}
}
