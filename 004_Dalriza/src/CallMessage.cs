using System;
using System.Collections;
using Dalriza.SDB;
using Dalriza.SDB.Sequence;

/// <summary>
/// A call from one lifeline to another.
/// </summary>
public class CallMessage : MessageBase
{
	public CallMessage()
	{
	}
}
