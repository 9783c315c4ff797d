using System;
using System.Collections;
using Dalriza.SDB;
using Dalriza.SDB.Sequence;

/// <summary>
/// A marker that refers to another diagram.
/// </summary>
public class ReferenceMarkerModel : ElementBase
{
	public ReferenceMarkerModel()
	{
	}
}
