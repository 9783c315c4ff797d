using System;
using System.Collections;
using Dalriza.SDB;
using Dalriza.SDB.Sequence;

/// <summary>
/// A plain text line in the body.
/// </summary>
public class SimpleElement : ElementBase
{
	public SimpleElement()
	{
	}
}
