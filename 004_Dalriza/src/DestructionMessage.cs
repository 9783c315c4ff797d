using System;
using System.Collections;
using Dalriza.SDB;
using Dalriza.SDB.Sequence;

/// <summary>
/// A message that ends the lifeline it goes to: drawn as an end (a cross at the lifeline).
/// </summary>
public class DestructionMessage : EndMessage
{
	public DestructionMessage()
	{
	}
}
