using System;
using System.Collections;
using System.Drawing;
using Dalriza.SDB;
using Dalriza.SDB.Sequence;

/// <summary>
/// The documentation note of an element.
/// </summary>
public class AnnotationElementUI : LayoutElement
{
	public AnnotationElementUI()
	{
	}
}
