/// <summary>
/// The body element that closes the innermost block open before it on its lifeline (its BlockSource).
/// </summary>
public class BlockEnd : ElementBase, IBlockSourceProvider
{
	public BlockEnd()
	{
	}

	/// <summary>
	/// The block the end closes, or null.
	/// </summary>
	public BlockStart Start
	{
		get
		{
			SequenceBody body = Parent as SequenceBody;
			return body == null ? null : body.FindStartBefore(this);
		}
	}

	public object BlockSource
	{
		get {return Source;}
	}
}
