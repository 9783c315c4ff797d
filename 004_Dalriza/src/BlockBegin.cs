/// <summary>
/// A body element that opens a block (BlockStart); the elements up to the BlockEnd with the same
/// BlockSource stand inside it.
/// </summary>
public abstract class BlockBegin : ElementBase, IBlockSourceProvider
{
	public virtual object BlockSource
	{
		get {return this;}
	}
}
