using System;
using System.Collections;
using Dalriza.SDB;
using Dalriza.SDB.Sequence;

/// <summary>
/// A message from one lifeline to another.
/// </summary>
public class MessageDefinition : ElementBase
{
	public MessageDefinition()
	{
	}
}
