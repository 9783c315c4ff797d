using System;
using System.Collections;
using Dalriza.SDB;
using Dalriza.SDB.Sequence;

/// <summary>
/// A message that creates the lifeline it goes to.
/// </summary>
public class CreationMessage : MessageBase
{
	public CreationMessage()
	{
	}

	/// <summary>
	/// A creation is a dashed line with an open arrow head.
	/// </summary>
	protected override void ResolveSpecificMessageAppearance(EndPointStyle values)
	{
		values.EndStyle = Dalriza.SDB.EndPointStyle.Asynchronous;
		values.LineAppearance.DashStyle = Dalriza.SDB.DefaultableDashStyle.Dash;
	}
}
