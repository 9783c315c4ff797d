/// <summary>
/// A return from a call.
/// </summary>
public class ReturnMessage : MessageBase
{
	public ReturnMessage()
	{
	}

	public override bool IsReturnMessage
	{
		get {return true;}
	}

	/// <summary>
	/// A return is a dashed line with an open arrow head.
	/// </summary>
	protected override void ResolveSpecificMessageAppearance(EndPointStyle values)
	{
		values.EndStyle = Dalriza.SDB.EndPointStyle.Asynchronous;
		values.LineAppearance.DashStyle = Dalriza.SDB.DefaultableDashStyle.Dash;
	}
}
