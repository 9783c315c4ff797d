/*
 * Application-wide controller for the sequence diagram editor, exposed as the ErrorReporter
 * singleton. The constructor wires private methods into base-class hooks for loading, saving,
 * help, startup document choice and registry state. At startup,
 * ConfigureApplicationStateFromRegistry fills in missing registry defaults, restores the
 * recent-file list and sets IsFirstRun. SelectInitialDocument and OpenDefaultDocument then read
 * that state to pick which model to open. SaveApplicationStateToRegistry writes the recent-file
 * list back under the same key it was read from. The remaining properties read registry values and
 * fall back to fixed defaults when a key is missing.
 */
using System;
using System.IO;
using System.Drawing.Printing;
using System.Windows.Forms;
using System.Security.Principal;
using System.Diagnostics;

using Dalriza.Common;
using Dalriza.SDB;

namespace SequenceDiagramEditor
{
    public sealed partial class ApplicationController : ErrorReporter
    {
        // --------------------------------------------------------------------------
        public ApplicationController()
            : base()
        {
            // A fresh list is created here so FileMRUList is never null before
            // ConfigureApplicationStateFromRegistry replaces it with the stored one.
            m_mruList = new MRUItemList(MaxMRUItems);
            m_initialFlagTaken = false;
            m_isFirstRun = false;

            // Each handler below is a delegate that the base class invokes at the matching point
            // of the application lifecycle. None of them is called from the constructor itself.
            AddModelLoader(new ModelMenuLoader(LoadModel));
            AddModelSaver(new ModelMenuSaver(SaveModel));
            PrimaryHelpHandler = new ModelMenuSaver(ShowPrimaryHelp);
            SecondaryHelpHandler = new ModelMenuSaver(ShowSecondaryHelp);
            CustomActionHandler = new ModelMenuSaver(RunCustomAction);
            CreateChildObjectFinalizer = new ModelMenuLoader(SelectInitialDocument);
            DefaultDocumentLoader = new ModelMenuLoader(OpenDefaultDocument);
            CustomCheckHandler = new ModelMenuLoader(RunCustomCheck);
            ConfigureApplicationStateFinalizer = new ModelMenuSaver(ConfigureApplicationStateFromRegistry);
            SaveApplicationState = new ModelMenuSaver(SaveApplicationStateToRegistry);
            MainFormCreator = new ModelMenuSaver(EnsureMainForm);
            // The help folder is resolved relative to the parent of the executable's folder, not
            // the executable's folder itself.
            ClientApplicationHelpPath = Path.Combine(Application.StartupPath, @"..\ClientApplicationHelp");
        } // ApplicationController

        // --------------------------------------------------------------------------
        public void AddRecentFile(string listName, string filePath, object documentObject)
        {
            // Builds the label as the list name, a space, then the file name without folder or
            // extension. For example, "Model" and "C:\work\flow.sdm" give "Model flow". The full
            // path is still stored as the item value.
            string fileName = Path.GetFileNameWithoutExtension(filePath);
            string label = string.Format("{0} {1}", listName, fileName);

            FileMRUList.Insert(label, filePath, documentObject, false);
        } // AddRecentFile

        // --------------------------------------------------------------------------
        private void ShowPrimaryHelp()
        {
            GetHelp(StringDecoder.DecodeString("\t.;(.34=\u000E2?\u001B**639;.354"));
        } // ShowPrimaryHelp

        // --------------------------------------------------------------------------
        private void ShowSecondaryHelp()
        {
            GetHelp(StringDecoder.DecodeString("\u0008?=3).?(34=.2?\t5<.-;(?"));
        } // ShowSecondaryHelp

        // --------------------------------------------------------------------------
        public void ApplyPageSettings(PageSettings pageSettings)
        {
            // When pageSettings is null, ApplyPrinterSettings is still called, with null settings.
            if (pageSettings != null)
            {
                ApplyPrinterSettings(pageSettings.PrinterSettings);
                return;
            }

            ApplyPrinterSettings((PrinterSettings)null);
        } // ApplyPageSettings

        // --------------------------------------------------------------------------
        public void ApplyPrintDocument(PrintDocument printDocument)
        {
            if (printDocument != null)
            {
                ApplyPrinterSettings(printDocument.PrinterSettings);
                return;
            }

            ApplyPrinterSettings((PrinterSettings)null);
        } // ApplyPrintDocument

        // --------------------------------------------------------------------------
        public static bool PrepareDisplay()
        {
            // Always returns true once ElementView2 has been initialized.
            ElementView2.Initialize();
            return true;
        } // PrepareDisplay

        // --------------------------------------------------------------------------
        public new void ReportError(Exception exception, bool showDialog)
        {
            // Reading TakeInitialFlag consumes it: only the first read returns false. Only a
            // ReportError call that makes that first read forwards the error; every later call is
            // dropped.
            if (!TakeInitialFlag)
            {
                base.ReportError(exception, showDialog);
            }
        } // ReportError

        // --------------------------------------------------------------------------
        public void ShowSideWindow(Form form, bool force)
        {
            // A forced call always opens a new side window. Otherwise one opens only on the first
            // run, and only while none has been created yet.
            if (force || (IsFirstRun && (m_sideWindow == null)))
            {
                m_sideWindow = new SideWindow(form);
                m_sideWindow.Show();
            }
        } // ShowSideWindow

        // --------------------------------------------------------------------------
        public static void OpenUrl(string page)
        {
            try
            {
                // The page is appended directly to a fixed help base address. Any failure to start
                // the browser is swallowed.
                Process.Start(string.Format("{0}{1}", "https://help.diagram-editor.example/", page));
            }
            catch
            {
            }
        } // OpenUrl

        // --------------------------------------------------------------------------
        private bool SelectInitialDocument()
        {
            // Returns false without opening anything when model management is off or the
            // application type does not match. ValidateSession in DiagramEditorForm applies the
            // same two checks.
            if (!AllowModelManagement)
            {
                return false;
            }

            if (ApplicationType != 1417089588)
            {
                return false;
            }

            // When the startup dialog is enabled, the create-new-model setting is not consulted at
            // all.
            if (TheRegistryDataManager.GetBooleanValue(m_showStartupDialogLabel))
            {
                using (RecentFilesDialog dialog = new RecentFilesDialog())
                {
                    dialog.LoadRecentItems(FileMRUList, 0);
                    DialogResult result = dialog.ShowDialog();

                    // The dialog's auto-open choice is persisted straight away, so
                    // OpenDefaultDocument sees it later in this same call.
                    TheRegistryDataManager.SetValue(m_autoOpenRecentLabel, dialog.AutoOpen);
                    if (!dialog.AutoOpen)
                    {
                        TheRegistryDataManager.SetValue(m_showStartupDialogLabel, true);
                    }

                    // Returns true only for OK together with one of the three dialog flags.
                    // Cancelling, or OK with none of them set, falls through to
                    // OpenDefaultDocument.
                    if (result == DialogResult.OK)
                    {
                        if (dialog.IsLocked)
                        {
                            return true;
                        }

                        if (dialog.HasChanged)
                        {
                            return true;
                        }

                        if (dialog.IsDirty)
                        {
                            return true;
                        }
                    }
                }
            }
            else if (TheRegistryDataManager.GetBooleanValue(m_createNewModelLabel) && CreateNewModel(typeof(DiagramModel), null))
            {
                return true;
            }

            return OpenDefaultDocument();
        } // SelectInitialDocument

        // --------------------------------------------------------------------------
        private bool OpenDefaultDocument()
        {
            // The sample file is tried only on the first run, which
            // ConfigureApplicationStateFromRegistry detects when the run counter key is missing.
            if (m_isFirstRun)
            {
                string samplePath = Path.Combine(Application.StartupPath, StringDecoder.DecodeString("\t;7*6?)t)>)"));

                if (File.Exists(samplePath) && LoadModelFromFile(samplePath, null, null))
                {
                    return true;
                }
            }

            // Item 0 is taken to be the most recent entry. A missing file or a failed load drops
            // through to OpenFallbackDocument.
            if (TheRegistryDataManager.GetBooleanValue(m_autoOpenRecentLabel) && (FileMRUList.Count > 0))
            {
                MRUListItem item = FileMRUList.GetItem(0);

                if (File.Exists(item.GetValue()) && LoadModelFromFile(item.GetValue(), null, null))
                {
                    return true;
                }
            }

            return OpenFallbackDocument();
        } // OpenDefaultDocument

        // --------------------------------------------------------------------------
        private void ConfigureApplicationStateFromRegistry()
        {
            // Each IsValidValue check below writes a default only when the key is missing, so
            // values the user has already set are left unchanged.
            if (!TheRegistryDataManager.IsValidValue(m_saveWindowRectsLabel))
            {
                TheRegistryDataManager.SetValue(m_saveWindowRectsLabel, false);
            }

            if (!TheRegistryDataManager.IsValidValue(m_showStartupDialogLabel))
            {
                TheRegistryDataManager.SetValue(m_showStartupDialogLabel, true);
            }

            // This is the same key that SaveApplicationStateToRegistry writes m_mruList to, so the
            // list stored at the last save is restored here.
            if (TheRegistryDataManager.IsValidValue(StringDecoder.DecodeString("\u0008?9?4.\t#).?7)")))
            {
                m_mruList = (MRUItemList)TheRegistryDataManager.GetObjectValue(StringDecoder.DecodeString("\u0008?9?4.\t#).?7)"));
            }
            else
            {
                m_mruList = new MRUItemList(MaxMRUItems);
            }

            // This literal is the same key as m_autoOpenRecentLabel, which is defaulted again just
            // below.
            if (!TheRegistryDataManager.IsValidValue(StringDecoder.DecodeString("\t.;(./*u\u0015*?4\u0016;).\t#).?7\u001B.\t.;(./*")))
            {
                TheRegistryDataManager.SetValue(StringDecoder.DecodeString("\t.;(./*u\u0015*?4\u0016;).\t#).?7\u001B.\t.;(./*"), false);
            }

            if (!TheRegistryDataManager.IsValidValue(m_autoOpenRecentLabel))
            {
                TheRegistryDataManager.SetValue(m_autoOpenRecentLabel, false);
            }

            if (!TheRegistryDataManager.IsValidValue(m_createNewModelLabel))
            {
                TheRegistryDataManager.SetValue(m_createNewModelLabel, false);
            }

            // -----------------------------------------------------------------
            bool autoLoadRecent = false;

            // Only when SettingsInitialized is absent are the auto-open and create-new settings
            // forced to false. That run auto-loads whenever any recent file exists.
            if (!TheRegistryDataManager.IsValidValue(m_settingsInitializedLabel))
            {
                TheRegistryDataManager.SetValue(m_settingsInitializedLabel, true);
                TheRegistryDataManager.SetValue(StringDecoder.DecodeString("\t.;(./*u\u0015*?4\u0016;).\t#).?7\u001B.\t.;(./*"), false);
                TheRegistryDataManager.SetValue(m_autoOpenRecentLabel, false);
                TheRegistryDataManager.SetValue(m_createNewModelLabel, false);
                autoLoadRecent = FileMRUList.Count > 0;
            }
            else
            {
                // On later runs, auto-load is on when auto-open is set and the list is not empty,
                // or whenever create-new-model is set.
                autoLoadRecent = (TheRegistryDataManager.GetBooleanValue(m_autoOpenRecentLabel) && (FileMRUList.Count > 0))
                    || TheRegistryDataManager.GetBooleanValue(m_createNewModelLabel);
            }

            AutoLoadRecentDocument = autoLoadRecent;

            if (!TheRegistryDataManager.IsValidValue(m_displayFormatLabel))
            {
                TheRegistryDataManager.SetValue(m_displayFormatLabel, StringDecoder.DecodeString("9`\u0006"));
            }

            // -----------------------------------------------------------------
            if (!TheRegistryDataManager.IsValidValue(m_useDocumentFolderLabel))
            {
                TheRegistryDataManager.SetValue(m_useDocumentFolderLabel, false);
            }
            else if (TheRegistryDataManager.GetBooleanValue(m_useDocumentFolderLabel))
            {
                string docPath = TheRegistryDataManager.GetStringValue(m_mruDocFolderPathLabel);

                if (!PathValidator.StringIsBlank(docPath) && Directory.Exists(docPath))
                {
                    SetModelDocumentFolderPath(docPath);
                }
            }

            // -----------------------------------------------------------------
            if (TheRegistryDataManager.IsValidValue(m_lineSizeLabel))
            {
                // The value acts as a run counter, incremented once per call. A missing key means
                // first run: it starts at 1 and the next start stores 2.
                int lineSize = TheRegistryDataManager.GetIntValue(m_lineSizeLabel);
                lineSize++;
                TheRegistryDataManager.SetValue(m_lineSizeLabel, lineSize);
            }
            else
            {
                TheRegistryDataManager.SetValue(m_lineSizeLabel, 1);
                m_isFirstRun = true;
            }

            if (!TheRegistryDataManager.IsValidValue(m_exportFilePathLabel))
            {
                TheRegistryDataManager.SetValue(m_exportFilePathLabel, StringDecoder.DecodeString("\u001B(3;6"));
            }

            if (!TheRegistryDataManager.IsValidValue(m_agendaReportFactorLabel))
            {
                TheRegistryDataManager.SetValue(m_agendaReportFactorLabel, (float)8);
            }

            if (!TheRegistryDataManager.IsValidValue(m_stackDiagramLabel))
            {
                TheRegistryDataManager.SetValue(m_stackDiagramLabel, true);
            }

            if (!TheRegistryDataManager.IsValidValue(m_newSessionLabel))
            {
                TheRegistryDataManager.SetValue(m_newSessionLabel, true);
            }
        } // ConfigureApplicationStateFromRegistry

        // --------------------------------------------------------------------------
        private void SaveApplicationStateToRegistry()
        {
            TheRegistryDataManager.SetValue(StringDecoder.DecodeString("\u0008?9?4.\t#).?7)"), m_mruList);
        } // SaveApplicationStateToRegistry

        // --------------------------------------------------------------------------
        private void EnsureMainForm()
        {
            if (MainForm == null)
            {
                MainForm = new HiddenMainForm();
                MainForm.Show();
                MainForm.Hide();
            }
        } // EnsureMainForm

        #region ApplicationController properties ***

        /// <summary>
        /// The cast throws if the base singleton is not an ApplicationController.
        /// </summary>
        public static new ApplicationController Instance
        {
            get
            {
                return (ApplicationController)ErrorReporter.Instance;
            }
        } // Instance

        public override MRUItemList FileMRUList
        {
            get
            {
                return m_mruList;
            }
        } // FileMRUList

        /// <summary>
        /// Returns 1 when the key is missing, which matches the value written on a first run.
        /// </summary>
        public int LineSize
        {
            get
            {
                if (TheRegistryDataManager.IsValidValue(m_lineSizeLabel))
                {
                    return TheRegistryDataManager.GetIntValue(m_lineSizeLabel);
                }

                return 1;
            }
        } // LineSize

        public bool IsFirstRun
        {
            get
            {
                return m_isFirstRun;
            }
        } // IsFirstRun

        public string ExportFilePath
        {
            get
            {
                if (TheRegistryDataManager.IsValidValue(m_exportFilePathLabel))
                {
                    return TheRegistryDataManager.GetStringValue(m_exportFilePathLabel);
                }

                return StringDecoder.DecodeString("\u001B(3;6");
            }
        } // ExportFilePath

        public float AgendaReportFactor
        {
            get
            {
                if (TheRegistryDataManager.IsValidValue(m_agendaReportFactorLabel))
                {
                    return TheRegistryDataManager.GetFloatValue(m_agendaReportFactorLabel);
                }

                // This fallback matches the default written at startup.
                return (float)8.0;
            }
        } // AgendaReportFactor

        public bool IsStartupPending
        {
            get
            {
                // A missing key counts as true, matching the default stored at startup.
                return !TheRegistryDataManager.IsValidValue(m_stackDiagramLabel)
                    || TheRegistryDataManager.GetBooleanValue(m_stackDiagramLabel);
            }
        } // IsStartupPending

        public void SetLastRunFlag(bool value)
        {
            TheRegistryDataManager.SetValue(m_stackDiagramLabel, value);
        } // SetLastRunFlag

        public bool IsNewSession
        {
            get
            {
                return !TheRegistryDataManager.IsValidValue(m_newSessionLabel)
                    || TheRegistryDataManager.GetBooleanValue(m_newSessionLabel);
            }
        } // IsNewSession

        public void SetNewSessionFlag(bool value)
        {
            TheRegistryDataManager.SetValue(m_newSessionLabel, value);
        } // SetNewSessionFlag

        /// <summary>
        /// This getter has a side effect. The first read returns false and flips the flag, and
        /// every later read returns true. ReportError relies on this.
        /// </summary>
        public bool TakeInitialFlag
        {
            get
            {
                bool wasTaken = m_initialFlagTaken;
                m_initialFlagTaken = true;
                return wasTaken;
            }
        } // TakeInitialFlag

        public bool HasSingleRecent
        {
            get
            {
                // False when the list is disabled, even if it holds exactly one item.
                return !FileMRUList.IsDisabled && (FileMRUList.Count == 1);
            }
        } // HasSingleRecent
        #endregion
        #region ApplicationController data ***

        /// <summary>
        /// This is the capacity of the recent-file list, both for the initial list and for the
        /// replacement created when no stored list is found.
        /// </summary>
        private const int MaxMRUItems = 9;
        private MRUItemList m_mruList;
        private bool m_initialFlagTaken;
        private bool m_isFirstRun;
        private SideWindow m_sideWindow;

        private const string m_saveWindowRectsLabel = "SaveWindowRects";
        private const string m_showStartupDialogLabel = "ShowStartupDialog";
        /// <summary>
        /// Unlike the other keys, this one is decoded at type initialization, so it cannot be a
        /// const.
        /// </summary>
        private static readonly string m_autoOpenRecentLabel = StringDecoder.DecodeString("\t.;(./*u\u0015*?4\u0016;).\t#).?7\u001B.\t.;(./*");
        private const string m_createNewModelLabel = "CreateNewModelOnStartup";
        private const string m_settingsInitializedLabel = "SettingsInitialized";
        private const string m_displayFormatLabel = "DisplayFormat";
        private const string m_useDocumentFolderLabel = "UseDocumentFolder";
        private const string m_mruDocFolderPathLabel = "MRUDocumentFolderPath";
        private const string m_lineSizeLabel = "LineSize";
        private const string m_exportFilePathLabel = "ExportFilePath";
        private const string m_agendaReportFactorLabel = "AgendaReportFactor";
        private const string m_stackDiagramLabel = "StackDiagram";
        private const string m_newSessionLabel = "NewSession";
        #endregion
    } // ApplicationController
} // SequenceDiagramEditor
