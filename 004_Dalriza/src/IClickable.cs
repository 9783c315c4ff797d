using System.Drawing;

/// <summary>
/// A view with a region the pointer clicks (a link that opens another diagram).
/// </summary>
public interface IClickable
{
	bool IsClickRegion(Point point, bool otherSide, DataTipContext owner);
	void ItemClicked(Point point, bool otherSide, DataTipContext owner);
	void ItemDoubleClicked(Point point, bool otherSide, DataTipContext owner);
}
