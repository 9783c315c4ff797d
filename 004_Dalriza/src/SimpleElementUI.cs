using System;
using System.Collections;
using System.Drawing;
using Dalriza.SDB;
using Dalriza.SDB.Sequence;

/// <summary>
/// The view of a plain text line in the body.
/// </summary>
public class SimpleElementUI : FlowElementUI
{
	public SimpleElementUI()
	{
	}
}
