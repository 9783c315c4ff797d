using System.Drawing.Printing;

/// <summary>
/// Tells whether page settings can be read (they can't when the printer they name is missing).
/// </summary>
public class PrintSettingsCheck
{
	private PrintSettingsCheck()
	{
	}

	/// <summary>
	/// Returns true when the page settings and the printer behind them can be read.
	/// </summary>
	public static bool IsValid(PageSettings settings)
	{
		if (settings == null)
			return false;
		try
		{
			return settings.PaperSize != null && settings.PaperSource != null && settings.PrinterResolution != null;
		}
		catch (InvalidPrinterException)
		{
			return false;
		}
	}
}
