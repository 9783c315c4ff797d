using System;
using System.Windows.Forms;

/// <summary>
/// Watches a control for the mouse coming over it and leaving it, and while tips are on calls the handlers given for
/// those moments (a control shows the text it cuts off in a data tip that way).
/// </summary>
public class PopupTracker : IDisposable
{
	private Control owner;
	private EventHandler activated;
	private EventHandler deactivated;
	private bool showTips;

	public PopupTracker(Control owner)
	{
		this.owner = owner;
		owner.MouseEnter += new EventHandler(OwnerMouseEnter);
		owner.MouseLeave += new EventHandler(OwnerMouseLeave);
	}

	/// <summary>Sets the handler called when the mouse comes over the control while tips are on.</summary>
	public void SetWndProcHandler(EventHandler handler)
	{
		activated = handler;
	}

	/// <summary>Sets the handler called when the mouse leaves the control, or tips go off.</summary>
	public void SetPopupDeactivatedHandler(EventHandler handler)
	{
		deactivated = handler;
	}

	/// <summary>Turns the tips on or off.</summary>
	public void ShowToolTops(bool show)
	{
		showTips = show;
		if (!show && deactivated != null)
			deactivated(owner, EventArgs.Empty);
	}

	public bool TipsShown
	{
		get { return showTips; }
	}

	private void OwnerMouseEnter(object sender, EventArgs e)
	{
		if (showTips && activated != null)
			activated(owner, e);
	}

	private void OwnerMouseLeave(object sender, EventArgs e)
	{
		if (deactivated != null)
			deactivated(owner, e);
	}

	public void Dispose()
	{
		if (owner != null)
		{
			owner.MouseEnter -= new EventHandler(OwnerMouseEnter);
			owner.MouseLeave -= new EventHandler(OwnerMouseLeave);
			owner = null;
		}
	}
}
