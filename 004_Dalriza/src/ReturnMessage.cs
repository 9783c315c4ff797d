using System;
using System.Collections;
using Dalriza.SDB;
using Dalriza.SDB.Sequence;

/// <summary>
/// A return from a call.
/// </summary>
public class ReturnMessage : MessageBase
{
	public ReturnMessage()
	{
	}
}
