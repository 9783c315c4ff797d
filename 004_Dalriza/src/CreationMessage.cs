using System;
using System.Collections;
using Dalriza.SDB;
using Dalriza.SDB.Sequence;

/// <summary>
/// A message that creates the lifeline it goes to.
/// </summary>
public class CreationMessage : MessageBase
{
	public CreationMessage()
	{
	}
}
