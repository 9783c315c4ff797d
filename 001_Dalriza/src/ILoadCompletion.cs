/// <summary>
/// An object told when all its fields are loaded.
/// </summary>
public interface ILoadCompletion
{
	void OnLoadCompleted();
}
