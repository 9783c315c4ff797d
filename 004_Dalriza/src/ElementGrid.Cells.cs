using System.Collections;
using System.Drawing;

/// <summary>
/// Resetting and placing the table's cells.
/// </summary>
public partial class ElementGrid
{
	/// <summary>
	/// Makes the next layout measure the table again.
	/// </summary>
	protected void Reset()
	{
		m_minimumRequiredSize = new Size(-1, -1);
		foreach (ArrayList row in m_rows)
		{
			foreach (Cell cell in row)
			{
				if (cell.Element != null)
					cell.Element.ResetText();
			}
		}
	}

	/// <summary>
	/// Places the cells row by row, left to right, inside the table's margin.
	/// </summary>
	protected void OffsetCellPositions(Rectangle bounds, ContentLayout textFormat)
	{
		int margin = 0;
		if (!textFormat.NodeSizeDP)
			margin = this.Diagram.PerformDUScaling(textFormat.InternalMargin, false);
		int y = bounds.Top + margin;
		foreach (ArrayList row in m_rows)
		{
			int x = bounds.Left + margin;
			int height = 0;
			foreach (Cell cell in row)
			{
				if (!cell.Visible)
					continue;
				cell.Location = new Point(x, y);
				x += cell.Size.Width;
				height = System.Math.Max(height, cell.Size.Height);
			}
			y += height;
		}
	}
}
