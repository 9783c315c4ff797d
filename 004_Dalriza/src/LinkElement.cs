using System;
using System.Collections;
using Dalriza.SDB;
using Dalriza.SDB.Sequence;

/// <summary>
/// A link from a lifeline to another diagram.
/// </summary>
public class LinkElement : ElementBase
{
	public LinkElement()
	{
	}
}
