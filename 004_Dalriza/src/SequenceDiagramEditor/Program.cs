using System;
using System.Windows.Forms;

namespace SequenceDiagramEditor
{
    public static class Program
    {
        // --------------------------------------------------------------------------
        [STAThread]
        public static void Main()
        {
            Application.EnableVisualStyles();
            Application.SetCompatibleTextRenderingDefault(false);

            new ApplicationController().Run();
        } // Main
    } // Program
} // SequenceDiagramEditor
