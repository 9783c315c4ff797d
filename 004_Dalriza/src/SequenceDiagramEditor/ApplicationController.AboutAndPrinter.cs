using System;
using System.Drawing.Printing;
using System.Windows.Forms;

using Dalriza.Common;
using Dalriza.SDB;

namespace SequenceDiagramEditor
{
    public sealed partial class ApplicationController
    {
        // --------------------------------------------------------------------------
        /// <summary>
        /// The about box; an unregistered copy says so in it.
        /// </summary>
        public void ShowAbout()
        {
            using (AboutForm dialog = new AboutForm())
            {
                if (!IsRegistered())
                {
                    dialog.AddCustomInfo(ResourceLookup.Get(Resources.Decode("\u001B85/.\u001E3;65=\u0005\u000F4(?=3).?(?>\u001639?4)?"), Resources.Decode("\u000F4(?=3).?(?>z)5<.-;(?z<5(z?,;6/;.354z*/(*5)?)z546#t")));
                }
                dialog.ShowDialog();
            }
        } // ShowAbout

        // --------------------------------------------------------------------------
        /// <summary>
        /// Tells the user when the chosen printer, or any printer, is missing, and offers the
        /// printer settings.
        /// </summary>
        public void ApplyPrinterSettings(PrinterSettings printerSettings)
        {
            string printerName = null;

            if (printerSettings != null)
            {
                printerName = printerSettings.PrinterName;
            }

            DialogResult result = DialogResult.Yes;
            string title = ResourceLookup.Get(Resources.Decode("\t\u001E\u0018\u001B**639;.354\u0017;4;=?(\u0005\u00134,;63>\n(34.?(\t?..34=)\u001F((5(\u0019;*.354"), Strings.CantPrintDialogTitle);

            if (Utility.IsNullOrEmpty(printerName) || (PrinterSettings.InstalledPrinters.Count == 0))
            {
                result = DialogService.Show(ResourceLookup.Get(Resources.Decode("\t\u001E\u0018\u001B**639;.354\u0017;4;=?(\u0005\u00145\u00134).;66?>\n(34.?()\u001F((5(\u000E?\"."), Strings.CantPrintSelectPrinterInSettingsUI_), title, MessageBoxButtons.YesNo, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
            }
            else
            {
                result = DialogService.Show(string.Format(ResourceLookup.Get(Resources.Decode("\t\u001E\u0018\u001B**639;.354\u0017;4;=?(\u0005\u00134,;63>\n(34.?(\u0014;7?\u001F((5(\u000E?\"."), Strings.PrintSpecifiedPrinterMissing_0_), printerName), title, MessageBoxButtons.YesNo, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
            }

            if (result == DialogResult.Yes)
            {
                using (PrintDialog dialog = new PrintDialog())
                {
                    dialog.PrinterSettings = (printerSettings != null) ? printerSettings : new PrinterSettings();
                    dialog.ShowDialog();
                }
            }
        } // ApplyPrinterSettings
    } // ApplicationController
} // SequenceDiagramEditor
