using System;
using System.Collections;
using System.Drawing;
using Dalriza.SDB;
using Dalriza.SDB.Sequence;

/// <summary>
/// The lifelines of a body view, one per header element.
/// </summary>
public class LifelineSetUI : LayoutElement
{
	public LifelineSetUI()
	{
	}
}
