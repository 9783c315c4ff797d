using System.Drawing;

/// <summary>
/// A view that follows the pointer passing over it.
/// </summary>
public interface IHoverable
{
	void OnMouseEnter();
	void OnMouseLeave();
	void OnMouseOver(Point point, DataTipContext owner);
}
