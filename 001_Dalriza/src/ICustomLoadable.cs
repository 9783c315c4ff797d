/// <summary>
/// An object loaded from its own bytes (non-described layout).
/// </summary>
public interface ICustomLoadable
{
	void CustomLoad(byte[] data);
}
