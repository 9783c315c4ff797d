/// <summary>
/// A window that names the command context its shortcuts work in.
/// </summary>
public interface CommandContextProvider
{
	long GetCommandContextId();
}
