using Infragistics.Win.UltraWinStatusBar;

/// <summary>
/// Shows a window's passing messages in its status bar.
/// </summary>
public class StatusTextManager
{
	private UltraStatusBar m_statusBar;

	public StatusTextManager(UltraStatusBar statusBar)
	{
		m_statusBar = statusBar;
	}

	public void SetText(string text)
	{
		m_statusBar.Text = text;
	}

	public void Clear()
	{
		m_statusBar.Text = string.Empty;
	}
}
