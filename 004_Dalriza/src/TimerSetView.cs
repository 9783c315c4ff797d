/*
 * View for a timer set. It keeps the base symbol and adds a connector end painted from the
 * lifeline point. Its text is the name, followed by the value between two decoded delimiters when
 * a value exists. It reports item type 22.
 */
using System.Drawing;

public class TimerSetView : TimerElementBase
{
	public TimerSetView()
	{
	}

	public override void LoadInputForm(ControlPage page, long itemType)
	{
		TimerEditPanel panel = page as TimerEditPanel;
		if (panel != null)
		{
			panel.LoadTimerSet(ElementModel);
		}
	}

	protected override void DrawConnectorEndPoint(Graphics g, Point connectorPoint, Point lifelinePoint, TimerAppearance appearance)
	{
		ConnectorEndPainter.Draw(g, appearance.LineAppearance, appearance.FillAppearance, appearance.TimerEndAppearance, lifelinePoint, connectorPoint, View);
	}

	protected override string GetTimerText()
	{
		TimerSet timerSet = ElementModel;
		if (timerSet != null)
		{
			string text = timerSet.Name;
			string value = timerSet.Value;
			// A null or empty value leaves just the name.
			if (value != null && value.Length > 0)
			{
				text = string.Concat(text, StringDecoder.DecodeString("r"), value, StringDecoder.DecodeString("s"));
			}
			return text;
		}
		return string.Empty;
	}

	protected override ElementData GetSource()
	{
		TimerSet timerSet = ElementModel;
		if (timerSet != null)
		{
			return timerSet.Source;
		}
		return null;
	}

	public new TimerSet ElementModel
	{
		get
		{
			return Element as TimerSet;
		}
	}

	public override long ItemType
	{
		get
		{
			return 22L;
		}
	}
}
