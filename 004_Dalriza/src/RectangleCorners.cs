using System.Drawing;

/// <summary>
/// The corner points of a rectangle.
/// </summary>
public static class RectangleCorners
{
	public static Point TopLeft(Rectangle r) {return new Point(r.Left, r.Top);}
	public static Point TopRight(Rectangle r) {return new Point(r.Right, r.Top);}
	public static Point BottomLeft(Rectangle r) {return new Point(r.Left, r.Bottom);}
	public static Point BottomRight(Rectangle r) {return new Point(r.Right, r.Bottom);}
}
