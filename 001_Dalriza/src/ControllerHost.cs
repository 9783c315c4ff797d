using System.Collections;
using System.Drawing;
using System.Windows.Forms;

/// <summary>
/// A control whose mouse and keyboard events controllers handle: it finds the item at a point and names the
/// controllers that take part.
/// </summary>
public interface ControllerHost
{
	Control GetControl();
	IControllerItem HitTest(Point p);
	bool PerformHitTest(ref ControllerMouseEvent mouseEvent);
	ArrayList GetMouseControllers(IControllerItem item, ref ControllerMouseEvent mouseEvent);
	ArrayList GetKeyboardControllers();
	ArrayList GetAllControllers();
	void OnMouseUp(ref ControllerMouseEvent mouseEvent);
	void ClearSelection();
}
