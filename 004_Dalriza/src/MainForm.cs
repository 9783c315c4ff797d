/*
 * Plugs the application's startup, settings and printing behaviour into the base AppContext by
 * handing it delegates in the constructor, which the base class then calls when it chooses.
 * Settings live in GlobalConfiguration. LoadSettings fills in missing keys with defaults, restores
 * the recent-file list and launch counter, and decides whether to start with a file. SaveSettings
 * writes the recent-file list back. CheckStartup either shows an options dialog or falls through
 * to OpenLastFile, which reopens the first recent entry and otherwise returns RequestUpgrade's
 * result. The printer helpers all funnel into ApplyPrinterSettings, which asks the user whether to
 * open a printer options page.
 */
using System;
using System.Windows.Forms;
using System.IO;
using System.Drawing.Printing;
using System.Diagnostics;
using Dalriza.Common;

public sealed partial class MainForm : AppContext {
  /// <summary>
  /// Recent-file list. The constructor builds an empty one, LoadSettings replaces it with the
  /// stored list or a new one built with 9, and SaveSettings writes it back.
  /// </summary>
  private MRUItemList m_mruItemList;
  /// <summary>
  /// One-shot flag used by TryBeginInit. It stays false until the first call and is true after it.
  /// </summary>
  private bool m_skipLaunchLogicThisDebuggingSession;
  /// <summary>
  /// Set to true only when LoadSettings finds no stored launch counter; IsFirstRun returns it.
  /// </summary>
  private bool m_isFirstVersionUse;
  /// <summary>
  /// Holds the most recent usage dialog created by ShowChildForm, and stays null until one is made.
  /// </summary>
  private AppUsageDialog m_usageDialog;

  /// <summary>
  /// Apart from setting field defaults, the constructor only registers callbacks and the data path
  /// with the base class; when each callback runs is up to the base.
  /// </summary>
  public MainForm() {
    m_mruItemList = new MRUItemList(9);
    m_skipLaunchLogicThisDebuggingSession = false;
    m_isFirstVersionUse = false;
    base.SetPrerequisiteCheck(new AppContext.BoolHandler(CheckPrerequisites));
    base.SetAboutHandler(new AppContext.VoidHandler(ShowAbout));
    base.SetFirstOptionsHandler(new AppContext.VoidHandler(this.ShowFirstOptionsPage));
    base.SetSecondOptionsHandler(new AppContext.VoidHandler(this.ShowSecondOptionsPage));
    base.SetCustomHandler(new AppContext.VoidHandler(this.OnCustomCommand));
    base.SetStartupCheck(new AppContext.BoolHandler(CheckStartup));
    base.SetOpenLastFileCheck(new AppContext.BoolHandler(OpenLastFile));
    base.SetInitializeCheck(new AppContext.BoolHandler(this.RegisterTypes));
    base.SetLoadSettingsHandler(new AppContext.VoidHandler(LoadSettings));
    base.SetSaveSettingsHandler(new AppContext.VoidHandler(SaveSettings));
    base.SetCreateMainWindowHandler(new AppContext.VoidHandler(CreateMainWindow));
    // The data path is placed under the application's startup folder by Path.Combine.
    base.SetDataPath(Path.Combine(Application.StartupPath, @"

"));
  }
  /// <summary>
  /// The key joins a fixed prefix, the module name and the configuration file name without its
  /// extension. For example, module "Net" with file "C:\cfg\main.xml" gives
  /// "SequenceDiagramEditor\Net\main". The file path and module object are stored with that key.
  /// </summary>
  public void AddMruEntry(string sModuleName, string sConfigurationFile_, object oConfigModule) {
    string sConfigKey = Path.GetFileNameWithoutExtension(sConfigurationFile_);
    string sKeyPath = String.Format("SequenceDiagramEditor\\{0}\\{1}", sModuleName, sConfigKey);
    this.GetMRUList().Insert(sKeyPath, sConfigurationFile_, oConfigModule, false);
  }
  /// <summary>
  /// The info text starts as a resource lookup. When the product is registered, it is replaced by
  /// text built from the licence info. The dialog is disposed by the using block after it closes.
  /// </summary>
  private void ShowAbout() {
    using (AboutDialog dialog = new AboutDialog()) {
      string sInfoText = ResourceLookup.Get(Resources.Decode("\u001B85/.\u001E3;65=\u0005\u000F4(?=3).?(?>\u001639?4)?"), Resources.Decode("\u000F4(?=3).?(?>z)5<.-;(?z<5(z?,;6/;.354z*/(*5)?)z546#t"));
      if (base.IsRegistered()) {
        sInfoText = String.Format(
          "\n\n{0}\n{1}\n{2}", base.GetLicenseInfo().GetUserName(), DialogService.NewLine, base.GetLicenseInfo().GetCompany(), DialogService.NewLine, base.GetLicenseInfo().GetSerialNumber());
      }
      dialog.AddCustomInfo(sInfoText);
      dialog.ShowDialog();
    }
  }
  private void ShowFirstOptionsPage() {
    base.ShowOptionsPage(Resources.Decode("\t.;(.34=\u000E2?\u001B**639;.354"));
  }
  private void ShowSecondOptionsPage() {
    base.ShowOptionsPage(Resources.Decode("\u0008?=3).?(34=.2?\t5<.-;(?"));
  }
  /// <summary>
  /// If the page settings are null, null is passed on, so ApplyPrinterSettings handles that case
  /// the same way as an unnamed printer.
  /// </summary>
  public void ApplyPageSettings(PageSettings pageSettings) {
    if (pageSettings != null) {
      this.ApplyPrinterSettings(pageSettings.PrinterSettings);
    }
    else {
      this.ApplyPrinterSettings((PrinterSettings) null);
    }
  }
  /// <summary>
  /// Works the same way as ApplyPageSettings, but takes the printer settings from a print document.
  /// </summary>
  public void ApplyPrintDocument(PrintDocument document) {
    if (document != null) {
      this.ApplyPrinterSettings(document.PrinterSettings);
    }
    else {
      this.ApplyPrinterSettings((PrinterSettings) null);
    }
  }
  /// <summary>
  /// A null settings object and an empty printer name are treated alike, as "no printer chosen".
  /// Every branch shows an error box with Yes/No buttons and Yes as the default. Answering Yes
  /// opens the printer options page.
  /// </summary>
  public void ApplyPrinterSettings(PrinterSettings printerSettings) {
    string sPrinterName = null;

    if (printerSettings != null) {
      sPrinterName = printerSettings.PrinterName;
    }

    // Starts as Yes, but each of the four branches below overwrites it with the user's answer.
    DialogResult eRetVal = DialogResult.Yes;
    if (Utility.IsNullOrEmpty(sPrinterName)) {
      if (PrinterSettings.InstalledPrinters.Count == 0) {
        eRetVal = DialogService.Show(ResourceLookup.Get(Resources.Decode("\t\u001E\u0018\u001B**639;.354\u0017;4;=?(\u0005\u00145\u00134).;66?>\n(34.?()\u001F((5(\u000E?\"."), Strings.CantPrintSelectPrinterInSettingsUI_), ResourceLookup.Get(Resources.Decode("\t\u001E\u0018\u001B**639;.354\u0017;4;=?(\u0005\u00134,;63>\n(34.?(\t?..34=)\u001F((5(\u0019;*.354"), Strings.CantPrintDialogTitle), MessageBoxButtons.YesNo, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
      }
      else {
        eRetVal = DialogService.Show(ResourceLookup.Get(Resources.Decode("\t\u001E\u0018\u001B**639;.354\u0017;4;=?(\u0005\u00145\u00134).;66?>\n(34.?()\u001F((5(\u000E?\"."), Strings.CantPrintSelectPrinterInSettingsUI_), ResourceLookup.Get(Resources.Decode("\t\u001E\u0018\u001B**639;.354\u0017;4;=?(\u0005\u00134,;63>\n(34.?(\t?..34=)\u001F((5(\u0019;*.354"), Strings.CantPrintDialogTitle), MessageBoxButtons.YesNo, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
      }
    }
    else {
      // A named printer is given, but no printers are installed at all, so the generic "select a
      // printer" message is used.
      if (PrinterSettings.InstalledPrinters.Count == 0) {
        eRetVal = DialogService.Show(ResourceLookup.Get(Resources.Decode("\t\u001E\u0018\u001B**639;.354\u0017;4;=?(\u0005\u00145\u00134).;66?>\n(34.?()\u001F((5(\u000E?\"."), Strings.CantPrintSelectPrinterInSettingsUI_), ResourceLookup.Get(Resources.Decode("\t\u001E\u0018\u001B**639;.354\u0017;4;=?(\u0005\u00134,;63>\n(34.?(\t?..34=)\u001F((5(\u0019;*.354"), Strings.CantPrintDialogTitle), MessageBoxButtons.YesNo, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
      }
      else {
        // Printers exist but the named one was not matched here, so the message includes
        // sPrinterName as its format argument.
        eRetVal = DialogService.Show(ResourceLookup.Get(Resources.Decode("\t\u001E\u0018\u001B**639;.354\u0017;4;=?(\u0005\u00134,;63>\n(34.?(\u0014;7?\u001F((5(\u000E?\"."), Strings.PrintSpecifiedPrinterMissing_0_, new object[] { sPrinterName }), ResourceLookup.Get(Resources.Decode("\t\u001E\u0018\u001B**639;.354\u0017;4;=?(\u0005\u00134,;63>\n(34.?(\t?..34=)\u001F((5(\u0019;*.354"), Strings.CantPrintDialogTitle), MessageBoxButtons.YesNo, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
      }
    }
    // Any answer other than Yes, including closing the box, leaves printer settings untouched.
    if (eRetVal == DialogResult.Yes) {
      base.ShowOptionsPage(Resources.Decode("\u00134,;63>\n(34.?(\t?..34=)\u001F((5("));
    }
  }

  /// <summary>
  /// Closes every open ModelElementForm and then reports that unloading may proceed, returning true
  /// without any condition.
  /// </summary>
  public static bool CanUnload() {
    ModelElementForm.CloseAll();
    return true;
  }
  /// <summary>
  /// Since TryBeginInit returns false only on its first call, just the first exception reaches the
  /// base handler. For example, on the first call the flag is false, so the base handles the
  /// exception; on the second call it returns true and the exception is skipped.
  /// </summary>
  public void HandleException(Exception exception, bool exitApplication) {
    if (!this.TryBeginInit()) {
      base.HandleException(exception, exitApplication);
    }
  }
  /// <summary>
  /// Because &amp;&amp; binds tighter than ||, a dialog is created whenever exitApplication is
  /// true, or on a first run when no dialog exists yet. With exitApplication true, a new dialog
  /// replaces any one already held.
  /// </summary>
  public void ShowChildForm(Form formToInspectForDirty, bool exitApplication) {
    if (exitApplication || this.IsFirstRun() &&
        m_usageDialog == null) {
      m_usageDialog = new AppUsageDialog(formToInspectForDirty);
      m_usageDialog.Show();
    }
  }
  /// <summary>
  /// The argument is appended directly to Strings.ErrorSolutionUrl. Any exception from
  /// Process.Start is swallowed, so a failed launch is silent.
  /// </summary>
  public static void OpenUrl(string url) {
    try {
      Process.Start(String.Format("{0}{1}", Strings.ErrorSolutionUrl, url));
    }
    catch {
    }
  }
  /// <summary>
  /// Returns false when the app is not initialized or when the product id differs from the fixed
  /// value checked here. Otherwise it chooses between the startup dialog, an automatic
  /// CreateDocument, and OpenLastFile.
  /// </summary>
  private bool CheckStartup() {
    if (!base.IsAppInitialized()) {
      return false;
    }

    if (base.GetProductId() != 1417089588) {
      return false;
    }

    // The dialog gets the recent-file list and 0. The manual-mode choice is stored whatever button
    // closes the dialog.
    if (base.GlobalConfiguration.GetBool(Strings.ShowStartupDialog)) {
      using (OptionsDialog dialog = new OptionsDialog()) {
        dialog.Initialize(this.GetMRUList(), 0);

        DialogResult eRetDlg = dialog.ShowDialog();
        base.GlobalConfiguration.SetValue(Strings.StartupDialogManualMode, dialog.IsManualMode());

        // Leaving manual mode turns on UpgradeOnStartup, which the else-if branch reads on a later
        // launch when the dialog is switched off.
        if (!dialog.IsManualMode()) {
          base.GlobalConfiguration.SetValue(Strings.UpgradeOnStartup, true);
        }

        // OK returns true only for upgrade, conversion or export mode. Cancel, or OK with none of
        // them, falls through to OpenLastFile.
        if (eRetDlg == DialogResult.OK) {
          if (dialog.IsUpgradeMode()) {
            return true;
          }

          if (dialog.IsConversionMode()) {
            return true;
          }

          if (dialog.IsExportMode()) {
            return true;
          }
        }
      }
    }
    else if (base.GlobalConfiguration.GetBool(Strings.UpgradeOnStartup) && 
      base.CreateDocument(typeof(ModelType18), (Type) null)) {
      // Reached only when the startup dialog is disabled, UpgradeOnStartup is true, and creating a
      // ModelType18 document succeeds.
      return true;
    }

    return OpenLastFile();
  }
  /// <summary>
  /// Runs only when the stored flag under this key is true and the recent list has entries. It then
  /// tries the entry at index 0. A missing file or a failed OpenDocument falls through to
  /// RequestUpgrade, whose result is returned.
  /// </summary>
  private bool OpenLastFile() {
    if (base.GlobalConfiguration.GetBool(Resources.Decode("\t.;(./*u\u0015*?4\u0016;).\t#).?7\u001B.\t.;(./*")) && GetMRUList().Count > 0) {
      MRUListItem mruItem = this.GetMRUList().GetAt(0);
      if (File.Exists(mruItem.GetPathname()) && 
        base.OpenDocument(mruItem.GetPathname(), (Type) null, (Type) null)) {
        return true;
      }
    }

    return RequestUpgrade();
  }
  /// <summary>
  /// Shows a modal ConnectionDialog first. Unregistered copies get a title and a "not ready"
  /// sub-header, while registered ones show the licence user and company. Only after the dialog
  /// closes are the model types registered under a wait cursor. The result re-reads
  /// IsAppInitialized.
  /// </summary>
  private bool RegisterTypes() {
    if(!base.IsAppInitialized()) {
      return false;
    }

    // The dialog is created before the outer try, so the outer finally can dispose of it even if
    // registration throws.
    ConnectionDialog _base = new ConnectionDialog();
    try {
      if (!base.IsRegistered()) {
        _base.SetTitle(Resources.Decode("\u000F4(?=3).?(?>z\t5<.-;(?"));
        _base.SetSubHeader(Strings.OtherApplicationPagesArentReady_);
      }
      else {
        _base.SetSubHeader(base.GetLicenseInfo().GetUserName());
        _base.SetFooter(base.GetLicenseInfo().GetCompany());
      }
      _base.ShowDialog();

      // The previous cursor is saved so the inner finally can restore it even when a Register call
      // throws.
      Cursor prev = Cursor.Current;
      Cursor.Current = Cursors.WaitCursor;
      try {
        // Each call maps a string key to a type in TypeRegistry. Two entries below use keys from
        // Strings instead of decoded resources.
        TypeRegistry.Register(Resources.Decode("\u0019565(\u001B**?;(;49?"), typeof(ModelType01));
        TypeRegistry.Register(Resources.Decode("\n?4\u001B**?;(;49?"), typeof(ModelType02));
        TypeRegistry.Register(Resources.Decode("\u001C54.\u001B**?;(;49?"), typeof(ModelType03));
        TypeRegistry.Register(Resources.Decode("\u000E?\".\u001B**?;(;49?"), typeof(ModelType04));
        TypeRegistry.Register(Resources.Decode("\u0018;91=(5/4>\u001B**?;(;49?"), typeof(ModelType05));
        TypeRegistry.Register(Resources.Decode("\u001F4>\n534.\u001B**?;(;49?"), typeof(ModelType06));
        TypeRegistry.Register(Resources.Decode("\u000E?\".\u00185\"\u001B**?;(;49?"), typeof(ModelType07));
        TypeRegistry.Register(Resources.Decode("\u0018(;9?\u001B**?;(;49?"), typeof(ModelType08));
        TypeRegistry.Register(Resources.Decode("\u001B9.5(\u001B**?;(;49?"), typeof(ModelType09));
        TypeRegistry.Register(Resources.Decode("\u001D(5/*\u001B**?;(;49?"), typeof(ModelType10));
        TypeRegistry.Register(Resources.Decode("\u001C(??\u00145.?\u001B**?;(;49?"), typeof(ModelType11));
        TypeRegistry.Register(Resources.Decode("\u001B**?;(;49?\u0017;4;=?("), typeof(ModelType12));
        TypeRegistry.Register(Resources.Decode("\u001B**?;(;49?\u0017;4;=?(\u001F4.(#"), typeof(ModelType13));
        TypeRegistry.Register(Resources.Decode("\u001B**?;(;49?\t.#6?\u0017;4;=?("), typeof(ModelType14));
        TypeRegistry.Register(Resources.Decode("\u001B**?;(;49?\t.#6?"), typeof(ModelType15));
        TypeRegistry.Register(Resources.Decode("\t\u001E\u0018\u00196;))3<3?("), typeof(ClassDefinition));
        TypeRegistry.Register(Resources.Decode("\t\u001E\u0018\u00196;))3<3?(\u001C(57\u0017;*\u001F4.(#"), typeof(ClassDefinition.MessageGroup));
        TypeRegistry.Register(Strings.UCConstraintList_SectionView, typeof(ModelType16));
        TypeRegistry.Register(Strings.ConstraintCaption, typeof(ModelType17));
        TypeRegistry.Register(Resources.Decode("\t\u001E\u0018\t#).?7"), typeof(ModelType18));
        TypeRegistry.Register(Resources.Decode("\t?+/?49?\u001E3;=(;7\n(5\"#"), typeof(ModelType19));
        TypeRegistry.Register(Resources.Decode("\t\u001E\u0018\t/8)#).?7"), typeof(ModelType20));
        TypeRegistry.Register(Resources.Decode("\t\u001E\u0018\t#).?7\u00175>?6"), typeof(ModelType21));
        TypeRegistry.Register(Resources.Decode("\t?+/?49?\u001B9.354"), typeof(ModelType22));
        TypeRegistry.Register(Resources.Decode("\t?+/?49?\u001B)#492(545/)\u0017?));=?"), typeof(ModelType23));
        TypeRegistry.Register(Resources.Decode("\t?+/?49?\u00186591\u001F6?7?4."), typeof(BlockElement));
        TypeRegistry.Register(Resources.Decode("\t?+/?49?\u00186591\u001F4>"), typeof(ModelType24));
        TypeRegistry.Register(Resources.Decode("\t?+/?49?\u00185>#"), typeof(DiagramBody));
        TypeRegistry.Register(Resources.Decode("\t?+/?49?\u00185>#\u001F6?7?4."), typeof(DiagramElement));
        TypeRegistry.Register(Resources.Decode("\t?+/?49?\u00185>#\u001F6?7?4.\u001B**?(;49?"), typeof(DiagramElement.Appearance));
        TypeRegistry.Register(Resources.Decode("\t?+/?49?\u00185>#\u001F6?7?4.\r3.2\t5/(9?"), typeof(EditorContext));
        TypeRegistry.Register(Resources.Decode("\t?+/?49?\u00185>#\u001F6?7?4.\r3.2\t5/(9?\u001B4>\u001E?).34;.354"), typeof(EditorFormBase));
        TypeRegistry.Register(Resources.Decode("\t?+/?49?\u0019;66\u0017?));=?"), typeof(ModelType25));
        TypeRegistry.Register(Resources.Decode("\t?+/?49?\u0019(?;.?\u0017?));=?"), typeof(ModelType26));
        TypeRegistry.Register(Resources.Decode("\t?+/?49?\u001E?).(5#\u001F6?7?4."), typeof(ResourceLookup));
        TypeRegistry.Register(Resources.Decode("\t?+/?49?\u001E?).(5#\u0017?));=?"), typeof(ModelType27));
        TypeRegistry.Register(Resources.Decode("\t?+/?49?\u001F6)?\u00186591\u001F6?7?4."), typeof(ModelType28));
        TypeRegistry.Register(Resources.Decode("\t?+/?49?\u001C65-\u00145.?"), typeof(ModelType29));
        TypeRegistry.Register(Resources.Decode("\t?+/?49?\u001C(??\u00145.?"), typeof(ModelType30));
        TypeRegistry.Register(Resources.Decode("\t?+/?49?\u0012?;>?("), typeof(ModelType31));
        TypeRegistry.Register(Resources.Decode("\t?+/?49?\u0012?;>?(\u001B9.5("), typeof(ModelType32));
        TypeRegistry.Register(Resources.Decode("\t?+/?49?\u0012?;>?(\u001F6?7?4.\u001B**?;(;49?"), typeof(DiagramNode.Appearance));
        TypeRegistry.Register(Resources.Decode("\t?+/?49?\u0012?;>?(\u001D(5/*"), typeof(ModelType33));
        TypeRegistry.Register(Resources.Decode("\t?+/?49?\u0012?;>?(\u001580?9."), typeof(ModelType34));
        TypeRegistry.Register(Resources.Decode("\t?+/?49?\u0012?;>?(\t?*;(;.5("), typeof(ModelType35));
        TypeRegistry.Register(Resources.Decode("\t?+/?49?\u0012?;>?(\t?*;(;.5(\u001F6?7?4.\u001B**?;(;49?"), typeof(ModelType36));
        TypeRegistry.Register(Resources.Decode("\t?+/?49?\u0012?;>?(\u000F43."), typeof(ModelType37));
        TypeRegistry.Register(Resources.Decode("\t?+/?49?\u0017?));=?"), typeof(ModelType38));
        TypeRegistry.Register(Resources.Decode("\t?+/?49?\u0017?));=?\u001B**?;(;49?"), typeof(ModelType38.Part));
        TypeRegistry.Register(Resources.Decode("\t?+/?49?\n;=?\u0018(?;1"), typeof(ModelType39));
        TypeRegistry.Register(Resources.Decode("\t?+/?49?\u0008?./(4\u0017?));=?"), typeof(ModelType40));
        TypeRegistry.Register(Resources.Decode("\t?+/?49?\t9?4;(35\u0019;)?"), typeof(ModelType41));
        TypeRegistry.Register(Resources.Decode("\t?+/?49?\t9?4;(35\u001F4>"), typeof(ModelType42));
        TypeRegistry.Register(Resources.Decode("\t?+/?49?\t9?4;(35\t.;(."), typeof(ModelType43));
        TypeRegistry.Register(Resources.Decode("\t?+/?49?\u001E3;=(;7"), typeof(ModelType44));
        TypeRegistry.Register(Resources.Decode("\t?+/?49?\t.;.?"), typeof(ModelType45));
        TypeRegistry.Register(Resources.Decode("\t?+/?49?\t.?;>#\t.;.?"), typeof(ModelType46));
        TypeRegistry.Register(Resources.Decode("\t?+/?49?\t/8\u001E3;=(;7"), typeof(ModelType47));
        TypeRegistry.Register(Resources.Decode("\t?+/?49?\u000E37?(\u001F6?7?4.\u001B**?;(;49?"), typeof(ModelType48));
        TypeRegistry.Register(Resources.Decode("\t?+/?49?\u000E37?(\u001F\"*3(;.354"), typeof(NamedGroupBase));
        TypeRegistry.Register(Resources.Decode("\t?+/?49?\u000E37?(\t.;(."), typeof(TypeRegistry));
        TypeRegistry.Register(Resources.Decode("\t?+/?49?\u000E37?(\t.5*"), typeof(ModelType49));
      }
      finally {
        Cursor.Current = prev;
      }
    }
    finally {
      if (_base != null) {
        _base.Dispose();
      }
    }

    // The app state is checked again after registration rather than reusing the first check.
    return base.IsAppInitialized();
  }

  /// <summary>
  /// Writes defaults only for keys that are missing, so values the user has already stored are
  /// kept.
  /// </summary>
  private void LoadSettings() {
    if (!base.GlobalConfiguration.Contains(Strings.UpgradeOnStartup)) {
      base.GlobalConfiguration.SetValue(Strings.UpgradeOnStartup, false);
    }
    if (!base.GlobalConfiguration.Contains(Strings.StartupDialogManualMode)) {
      base.GlobalConfiguration.SetValue(Strings.StartupDialogManualMode, true);
    }
    // The recent list must be loaded here before the start-with-file decision below, because that
    // decision reads GetMRUList().Count.
    if (base.GlobalConfiguration.Contains(Resources.Decode("\u0008?9?4.\t#).?7)"))) {
      m_mruItemList = (MRUItemList)(base.GlobalConfiguration.GetValue(Resources.Decode("\u0008?9?4.\t#).?7)")));
    }
    else {
      m_mruItemList = new MRUItemList(9);
    }
    if (!base.GlobalConfiguration.Contains(Resources.Decode("\t.;(./*u\u0015*?4\u0016;).\t#).?7\u001B.\t.;(./*"))) {
      base.GlobalConfiguration.SetValue(Resources.Decode("\t.;(./*u\u0015*?4\u0016;).\t#).?7\u001B.\t.;(./*"), false);
    }
    if (!base.GlobalConfiguration.Contains(Strings.ReopenLastFile)) {
      base.GlobalConfiguration.SetValue(Strings.ReopenLastFile, false);
    }
    if (!base.GlobalConfiguration.Contains(Strings.StartWithNewFile)) {
      base.GlobalConfiguration.SetValue(Strings.StartWithNewFile, false);
    }

    bool startWithFile = false;
    // The first time settings are seen, the three start flags are forced to false and the app
    // starts with a file whenever the recent list is non-empty.
    if (!base.GlobalConfiguration.Contains(Strings.SettingsInitialized)) {
      base.GlobalConfiguration.SetValue(Strings.SettingsInitialized, true);
      base.GlobalConfiguration.SetValue(Resources.Decode("\t.;(./*u\u0015*?4\u0016;).\t#).?7\u001B.\t.;(./*"), false);
      base.GlobalConfiguration.SetValue(Strings.ReopenLastFile, false);
      base.GlobalConfiguration.SetValue(Strings.StartWithNewFile, false);
      startWithFile = (GetMRUList().Count > 0);
    }
    else {
      // On later launches: (ReopenLastFile and a non-empty list) or StartWithNewFile. For example,
      // ReopenLastFile true with an empty list and StartWithNewFile false gives false.
      startWithFile = base.GlobalConfiguration.GetBool(Strings.ReopenLastFile) && GetMRUList().Count > 0 ||
                      base.GlobalConfiguration.GetBool(Strings.StartWithNewFile);
    }
    base.SetStartWithFile(startWithFile);
    if (!base.GlobalConfiguration.Contains(Strings.DefaultFormat)) {
      base.GlobalConfiguration.SetValue(Strings.DefaultFormat, Resources.Decode("9`\u0006"));
    }
    // When the key is first created, it is set to false and no folder is restored. Otherwise the
    // last folder is used only if the option is true and the folder is non-empty and still exists.
    if (!base.GlobalConfiguration.Contains(Strings.RememberLastFolder)) {
      base.GlobalConfiguration.SetValue(Strings.RememberLastFolder, false);
    }
    else if (base.GlobalConfiguration.GetBool(Strings.RememberLastFolder)) {
      string sFolder = base.GlobalConfiguration.GetString(Strings.LastFolder);
      if (!Utility.IsNullOrEmpty(sFolder) && Directory.Exists(sFolder)) {
        base.SetWorkingDirectory(sFolder);
      }
    }
    // Counts launches. A stored 4 becomes 5. When no counter exists, it is set to 1 and the
    // first-version flag is raised for IsFirstRun and ShowChildForm.
    if (base.GlobalConfiguration.Contains(Strings.LaunchCount)) {
      int iVal = base.GlobalConfiguration.GetInt(Strings.LaunchCount);
      iVal += 1;
      base.GlobalConfiguration.SetValue(Strings.LaunchCount, iVal);
    }
    else {
      base.GlobalConfiguration.SetValue(Strings.LaunchCount, 1);
      m_isFirstVersionUse = true;
    }
    // The default font face here is the same resource string GetTargetFontFace falls back to.
    if (!base.GlobalConfiguration.Contains(Strings.FontFace)) {
      base.GlobalConfiguration.SetValue(Strings.FontFace, Resources.Decode("\u001B(3;6"));
    }
    if (!base.GlobalConfiguration.Contains(Strings.FontSize)) {
        // The 8f default matches the fallback in FontSize.
        base.GlobalConfiguration.SetValue(Strings.FontSize, 8f);
    }
    if (!base.GlobalConfiguration.Contains(Strings.ShowToolbar)) {
      base.GlobalConfiguration.SetValue(Strings.ShowToolbar, true);
    }
    if (!base.GlobalConfiguration.Contains(Strings.ShowStatusBar)) {
      base.GlobalConfiguration.SetValue(Strings.ShowStatusBar, true);
    }
  }
  /// <summary>
  /// Only the recent-file list is persisted here, under the same key LoadSettings reads it from.
  /// </summary>
  private void SaveSettings() {
    base.GlobalConfiguration.SetValue(Resources.Decode("\u0008?9?4.\t#).?7)"), m_mruItemList);
  }
  /// <summary>
  /// Creates the ShellWindow only once. Showing and then immediately hiding it leaves the window
  /// created but not visible.
  /// </summary>
  private void CreateMainWindow() {
    if (base.GetMainWindow() == null) {
      base.SetMainWindow((Form) new ShellWindow());
      base.GetMainWindow().Show();
      base.GetMainWindow().Hide();
    }
  }
  /// <summary>
  /// Casts the base singleton. An instance of another type would throw InvalidCastException, and a
  /// null instance returns null.
  /// </summary>
  public static MainForm Instance() {
    return (MainForm) AppContext.GetInstance();
  }
  /// 
  /// Retrieves the mru list.
  /// 
  /// The mru list.
  public MRUItemList GetMRUList() {
    return m_mruItemList;
  }

  /// 
  /// Returns the application id.
  /// 
  /// The application id.
  public int GetAppId() {
    // Falls back to 1 when no id is stored.
    if (base.GlobalConfiguration.Contains(Strings.AppId)) {
      return base.GlobalConfiguration.GetInt(Strings.AppId);
    }
    else {
      return 1;
    }
  }

  /// 
  /// Determines whether this instance is first version use.
  /// 
  /// true if this instance is first version use; otherwise, false .
  public bool IsFirstRun() {
    return m_isFirstVersionUse;
  }

  /// 
  /// Gets the target font face.
  /// 
  /// The target font face.
  public string GetTargetFontFace() {
    if (base.GlobalConfiguration.Contains(Strings.FontFace)) {
      return base.GlobalConfiguration.GetString(Strings.FontFace);
    }
    else {
      return Resources.Decode("\u001B(3;6");
    }
  }

  /// 
  /// Gets the size of the target font.
  /// 
  /// The size of the target font.
  public float FontSize {
    // Falls back to 8f, the same value LoadSettings stores as the default.
    get {
      if (base.GlobalConfiguration.Contains(Strings.FontSize)) {
        return base.GlobalConfiguration.GetFloat(Strings.FontSize);
      }
      else {
        return 8f;
      }
    }
  }

  /// <summary>
  /// Reads PreviewEnabled, the key written by SetPreviewEnabled. The result is true when the key is
  /// missing or stored true, and false only when it is explicitly stored false.
  /// </summary>
  public bool IsFeatureEnabled() {
    return !base.GlobalConfiguration.Contains(Strings.PreviewEnabled) ||
           base.GlobalConfiguration.GetBool(Strings.PreviewEnabled);
  }

  public void SetPreviewEnabled(bool bStartWithFile) {
    base.GlobalConfiguration.SetValue(Strings.PreviewEnabled, bStartWithFile);
  }

  /// <summary>
  /// Uses the same pattern as IsFeatureEnabled. An absent IsDirty key counts as dirty, and only a
  /// stored false reports clean.
  /// </summary>
  public bool IsDirty() {
    return !base.GlobalConfiguration.Contains(Strings.IsDirty) ||
           base.GlobalConfiguration.GetBool(Strings.IsDirty);
  }

  public void SetDirty(bool bisNewFile) {
    base.GlobalConfiguration.SetValue(Strings.IsDirty, bisNewFile);
  }

  /// <summary>
  /// Returns the flag's previous value and then sets it. The first call returns false, and every
  /// later call returns true.
  /// </summary>
  public bool TryBeginInit() {
    bool bTestSingleInstance = m_skipLaunchLogicThisDebuggingSession;
    m_skipLaunchLogicThisDebuggingSession = true;
    return bTestSingleInstance;
  }

  public bool HasSingleRecent() {
    // True only when the recent-files collection holds exactly one entry. The IsEmpty check runs
    // first, so an empty collection returns false before GetCount is reached.
    return !base.GetRecentFiles().IsEmpty() && base.GetRecentFiles().GetCount() == 1;
  }
}
