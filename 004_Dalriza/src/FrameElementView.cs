using System;
using System.Collections;
using System.Drawing;
using Dalriza.SDB;
using Dalriza.SDB.Sequence;

/// <summary>
/// The view of a frame around a part of the diagram.
/// </summary>
public class FrameElementView : FlowElementUI
{
	public FrameElementView()
	{
	}
}
