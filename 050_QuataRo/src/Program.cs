/*
 * Sets up visual styles and text rendering and routes unhandled exceptions to GlobalErrorHandler,
 * both those from any thread and those from the UI message loop. It then runs the management
 * console window until that window closes.
 */
using System;
using System.Windows.Forms;
using QuataRo.Shared.Dialogs;

namespace QuataRo.FlowCollector
{
    internal static class Program
    {
        /// <summary>Starts the management console of the flow collector.</summary>
        [STAThread]
        private static void Main()
        {
            Application.EnableVisualStyles();
            Application.SetCompatibleTextRenderingDefault(false);
            AppDomain.CurrentDomain.UnhandledException += GlobalErrorHandler.Global_ExceptionHandler;
            Application.ThreadException += (sender, e) => GlobalErrorHandler.ShowExceptionMessage(e.Exception);
            Application.Run(new ManagementHost(ManagementHost.ReadOptions(), ManagementHost.CreateApplets()));
        }
    }
}
