using System.Drawing;
using System.Windows.Forms;

/// <summary>
/// Places drop-downs next to the control they belong to.
/// </summary>
public class DropDownPositioner
{
	private DropDownPositioner()
	{
	}

	/// <summary>
	/// Gets where a drop-down of a control goes: below the control's screen rectangle, or above it when the screen
	/// has more room there.
	/// </summary>
	public static Point GetExclusionPosition(Rectangle screenRect)
	{
		Rectangle area = Screen.FromRectangle(screenRect).WorkingArea;
		int below = area.Bottom - screenRect.Bottom;
		int above = screenRect.Top - area.Top;
		if (below >= above)
			return new Point(screenRect.Left, screenRect.Bottom);
		return new Point(screenRect.Left, screenRect.Top);
	}
}
