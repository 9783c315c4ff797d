/// <summary>
/// Names of the settings the program keeps, and texts of its messages.
/// </summary>
public static class Strings
{
	public const string AppId = "AppId";
	public const string CantPrintDialogTitle = "Cannot print";
	public const string CantPrintSelectPrinterInSettingsUI_ = "No printer is installed. Select a printer in the printer settings.";
	public const string ConstraintCaption = "Constraint";
	public const string DefaultFormat = "DefaultFormat";
	public const string ErrorSolutionUrl = "";
	public const string FontFace = "FontFace";
	public const string FontSize = "FontSize";
	public const string IsDirty = "IsDirty";
	public const string LastFolder = "LastFolder";
	public const string LaunchCount = "LaunchCount";
	public const string OtherApplicationPagesArentReady_ = "The other pages are not ready yet.";
	public const string PreviewEnabled = "PreviewEnabled";
	public const string PrintSpecifiedPrinterMissing_0_ = "The printer {0} is not available.";
	public const string RememberLastFolder = "RememberLastFolder";
	public const string ReopenLastFile = "ReopenLastFile";
	public const string SettingsInitialized = "SettingsInitialized";
	public const string ShowStartupDialog = "ShowStartupDialog";
	public const string ShowStatusBar = "ShowStatusBar";
	public const string ShowToolbar = "ShowToolbar";
	public const string StartWithNewFile = "StartWithNewFile";
	public const string StartupDialogManualMode = "StartupDialogManualMode";
	public const string UCConstraintList_SectionView = "ConstraintList";
	public const string UpgradeOnStartup = "UpgradeOnStartup";

}
