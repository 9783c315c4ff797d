using System;
using System.Collections;
using Dalriza.SDB;
using Dalriza.SDB.Sequence;

/// <summary>
/// A class lifeline.
/// </summary>
public class ClassElement : ElementData
{
	public ClassElement()
	{
	}
}
