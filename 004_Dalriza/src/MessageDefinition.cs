using System;
using System.Collections;
using Dalriza.SDB;
using Dalriza.SDB.Sequence;

/// <summary>
/// A message from one lifeline to another.
/// </summary>
public class MessageDefinition : ElementBase
{
	public MessageDefinition()
	{
	}

	/// <summary>
	/// A message's name is its text (what its page edits and its view shows).
	/// </summary>
	public override string Name
	{
		get {return Text;}
		set {Text = value;}
	}
}
