/// <summary>
/// A view that stands across the whole body (a double bar): the lifelines break at it.
/// </summary>
public interface IBarElement
{
}
