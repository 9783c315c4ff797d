/*
 * View for a timer signal with the base symbol and the timer name as text. It reports item type
 * 24.
 */
using System.Drawing;

public class TimerSignalView : TimerElementBase
{
	public TimerSignalView()
	{
	}

	public override void LoadInputForm(ControlPage page, long itemType)
	{
		TimerEditPanel panel = page as TimerEditPanel;
		if (panel != null)
		{
			panel.LoadTimerSignal(ElementModel);
		}
	}

	protected override void DrawConnectorEndPoint(Graphics g, Point connectorPoint, Point lifelinePoint, TimerAppearance appearance)
	{
		// The connector point is passed before the lifeline point, the reverse of the order in the
		// set and reset views.
		ConnectorEndPainter.Draw(g, appearance.LineAppearance, appearance.FillAppearance, appearance.TimerEndAppearance, connectorPoint, lifelinePoint, View);
	}

	protected override string GetTimerText()
	{
		TimerSignal signal = ElementModel;
		if (signal != null)
		{
			return signal.Name;
		}
		return string.Empty;
	}

	protected override ElementData GetSource()
	{
		TimerSignal signal = ElementModel;
		if (signal != null)
		{
			return signal.Source;
		}
		return null;
	}

	public new TimerSignal ElementModel
	{
		get
		{
			return Element as TimerSignal;
		}
	}

	public override long ItemType
	{
		get
		{
			return 24L;
		}
	}
}
