using System;
using System.Collections;
using Dalriza.SDB;
using Dalriza.SDB.Sequence;

/// <summary>
/// A message that ends the lifeline it goes to.
/// </summary>
public class DestructionMessage : MessageBase
{
	public DestructionMessage()
	{
	}
}
