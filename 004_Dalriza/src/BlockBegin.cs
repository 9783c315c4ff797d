/// <summary>
/// A body element that opens a block (BlockStart); the elements up to the BlockEnd on the same
/// lifeline (its BlockSource, as SequenceBody.2's block elements have it) stand inside it.
/// </summary>
public abstract class BlockBegin : ElementBase, IBlockSourceProvider
{
	public virtual object BlockSource
	{
		get {return Source;}
	}
}
