using System;
using System.Collections;
using System.Drawing;
using Dalriza.SDB;
using Dalriza.SDB.Sequence;

/// <summary>
/// The view of a freely placed note.
/// </summary>
public class FreeNoteView : FlowElementUI
{
	public FreeNoteView()
	{
	}
}
