/*
 * View for a timer reset. It draws its symbol as two crossing diagonals instead of the base shape
 * and paints a connector end from the lifeline point toward the symbol. Its text is the timer
 * name, and it loads reset models into the timer edit panel. It reports item type 23.
 */
using System.Drawing;

public class TimerResetView : TimerElementBase
{
	public TimerResetView()
	{
	}

	public override void LoadInputForm(ControlPage page, long itemType)
	{
		TimerEditPanel panel = page as TimerEditPanel;
		if (panel != null)
		{
			// Nothing is loaded unless the page is a TimerEditPanel.
			panel.LoadTimerReset(ElementModel);
		}
	}

	protected override void DrawTimerSymbol(Graphics g, TimerAppearance appearance)
	{
		int symbolOffsetY = View.PerformDUScaling(TimerElementBase.TimerSymbolWidthScale, true);
		int symbolOffsetX = View.PerformDUScaling(TimerElementBase.TimerSymbolHeightScale, false);
		Point symbolTopLeft = RectangleCorners.TopLeft(Bounds);
		symbolTopLeft.Offset(timerSymbolOffset.X, timerSymbolOffset.Y);
		Point symbolBottomRight = symbolTopLeft;
		symbolBottomRight.Offset(symbolOffsetX, symbolOffsetY);
		using (Pen pen = appearance.TimerSymbolLineAppearance.CreatePen())
		{
			// The two diagonals of the symbol box form a cross. No fill is painted, so the fill
			// appearance is not used for the symbol.
			DrawingHelpers.LineDrawer.DrawLine(g, pen, symbolTopLeft, symbolBottomRight);
			DrawingHelpers.LineDrawer.DrawLine(g, pen, symbolTopLeft.X, symbolBottomRight.Y, symbolBottomRight.X, symbolTopLeft.Y);
		}
	}

	protected override void DrawConnectorEndPoint(Graphics g, Point connectorPoint, Point lifelinePoint, TimerAppearance appearance)
	{
		// The lifeline point is passed before the connector point, the same order the set view
		// uses.
		ConnectorEndPainter.Draw(g, appearance.LineAppearance, appearance.FillAppearance, appearance.TimerEndAppearance, lifelinePoint, connectorPoint, View);
	}

	protected override string GetTimerText()
	{
		TimerReset timerReset = ElementModel;
		if (timerReset != null)
		{
			return timerReset.Name;
		}
		return string.Empty;
	}

	protected override ElementData GetSource()
	{
		TimerReset timerReset = ElementModel;
		if (timerReset != null)
		{
			return timerReset.Source;
		}
		return null;
	}

	public new TimerReset ElementModel
	{
		get
		{
			return Element as TimerReset;
		}
	}

	public override long ItemType
	{
		get
		{
			return 23L;
		}
	}
}
