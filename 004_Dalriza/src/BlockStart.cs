using System;
using System.Collections;
using Dalriza.SDB;
using Dalriza.SDB.Sequence;

/// <summary>
/// The start of a block (an operation, a loop, an alternative) on a lifeline.
/// </summary>
public class BlockStart : BlockBegin
{
	public BlockStart()
	{
	}
}
