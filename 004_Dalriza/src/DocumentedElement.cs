using System;
using System.Collections;
using Dalriza.SDB;
using Dalriza.SDB.Sequence;

/// <summary>
/// A brace with documentation text beside a range of the diagram.
/// </summary>
public class DocumentedElement : ElementBase
{
	public DocumentedElement()
	{
	}
}
