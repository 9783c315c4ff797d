/// <summary>
/// An item of a host that the mouse can point at: what a person may do with it.
/// </summary>
public interface IControllerItem
{
	bool Matches(IControllerItem other);
	bool IsClickable { get; }
	bool IsDoubleClickable { get; }
	bool IsDraggable { get; }
	bool IsSelectable { get; }
}
