/// <summary>
/// An object that lets a field's existing value be loaded in place.
/// </summary>
public interface IInPlaceLoader
{
	bool PerformInPlaceLoad(string name, int index, out object existing);
}
