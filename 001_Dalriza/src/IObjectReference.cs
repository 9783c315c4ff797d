/// <summary>
/// A loaded object that hands back another as the real one.
/// </summary>
public interface IObjectReference
{
	object GetRealObject();
}
