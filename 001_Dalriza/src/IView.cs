/// <summary>
/// A view that an object reference event concerns (see ObjectReferenceEventArgs).
/// </summary>
public interface IView
{
}
