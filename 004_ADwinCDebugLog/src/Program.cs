/*
 * Starts the WinForms message loop on a single-threaded apartment thread, with ConsoleF as the
 * main window.
 */
using System;
using System.Windows.Forms;

namespace ADwinC_DebugLog
{
    static class Program
    {
        [STAThread]
        static void Main()
        {
            Application.EnableVisualStyles();
            Application.SetCompatibleTextRenderingDefault(false);
            Application.Run(new ConsoleF());
        }
    }
}
