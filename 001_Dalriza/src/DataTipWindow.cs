using System;
using System.Drawing;
using System.Windows.Forms;

/// <summary>
/// A tip that shows a text at a place on the screen, over a control (the full text of a control that cuts it off).
/// </summary>
public class DataTipWindow : IDisposable
{
	private Control owner;
	private ToolTip toolTip = new ToolTip();

	public DataTipWindow(Control owner)
	{
		this.owner = owner;
	}

	/// <summary>Milliseconds before the tip shows.</summary>
	public int Delay
	{
		get { return toolTip.InitialDelay; }
		set { toolTip.InitialDelay = value; }
	}

	public int TipWidth { get; set; }

	public Point ScreenLocation { get; set; }

	public string TipText { get; set; }

	public bool Visible { get; private set; }

	/// <summary>Shows the text at the screen location.</summary>
	public void Show()
	{
		Point p = owner.PointToClient(ScreenLocation);
		toolTip.Show(TipText, owner, p.X, p.Y + owner.Height);
		Visible = true;
	}

	public void Hide()
	{
		toolTip.Hide(owner);
		Visible = false;
	}

	public void Dispose()
	{
		toolTip.Dispose();
	}
}
