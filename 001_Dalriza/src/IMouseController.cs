using System.Windows.Forms;

/// <summary>
/// A controller that turns the mouse and keyboard events of a host into calls on the host.
/// </summary>
public interface IMouseController
{
	bool HasCapture { get; }
	void SetCurrentControllerItem(IControllerItem item);
	bool OnMouseDown(ref ControllerMouseEvent mouseEvent);
	void OnMouseMove(ref ControllerMouseEvent mouseEvent);
	void OnMouseUp(ref ControllerMouseEvent mouseEvent);
	void OnMouseLeave(ref ControllerMouseEvent mouseEvent);
	void OnMouseWheel(MouseEventArgs e);
	bool OnKeyDown(KeyEventArgs e);
	bool OnKeyUp(KeyEventArgs e);
	void OnDoubleClick();
	void OnCancelMode();
	void OnLostCapture();
	void OnClientDisposed();
}
