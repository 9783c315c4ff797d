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
}
