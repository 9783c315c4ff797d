using System;
using System.Collections;
using Dalriza.SDB;
using Dalriza.SDB.Sequence;

/// <summary>
/// A frame around a part of the diagram.
/// </summary>
public class FrameElement : ElementBase
{
	public FrameElement()
	{
	}
}
