using System;
using System.Collections;
using Dalriza.SDB;
using Dalriza.SDB.Sequence;

/// <summary>
/// A relationship between two lifelines.
/// </summary>
public class RelationshipDefinition : ElementBase
{
	public RelationshipDefinition()
	{
	}
}
