/// <summary>
/// A body element that divides a block (an else part) and ends the part before it.
/// </summary>
public interface IBlockTerminator
{
}
