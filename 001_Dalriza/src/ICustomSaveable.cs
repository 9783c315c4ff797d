/// <summary>
/// An object stored as its own bytes (non-described layout).
/// </summary>
public interface ICustomSaveable
{
	byte[] CustomSave();
}
