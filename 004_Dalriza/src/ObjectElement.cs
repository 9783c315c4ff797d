using System;
using System.Collections;
using Dalriza.SDB;
using Dalriza.SDB.Sequence;

/// <summary>
/// An object lifeline.
/// </summary>
public class ObjectElement : ElementData
{
	public ObjectElement()
	{
	}
}
