using System.Drawing;

/// <summary>
/// A view that shows a data tip (its element's documentation) when the pointer rests on it.
/// </summary>
public interface IDataTipProvider
{
	bool MatchesDataTipItem(IDataTipProvider item);
	bool NeedsDataTip(Point point, DataTipContext context);
	string GetDataTipText(Point point, DataTipContext context);
}
