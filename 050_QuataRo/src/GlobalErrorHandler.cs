using System;
using System.Windows.Forms;

namespace QuataRo.Shared.Dialogs
{
    /// <summary>
    /// Shows an exception to the user: the message (or the caller's text) with the exception's
    /// details, and writes it to the log.
    /// </summary>
    public static class GlobalErrorHandler
    {
        /// <summary>The handler's signature matches UnhandledExceptionEventHandler.</summary>
        public static void Global_ExceptionHandler(object sender, UnhandledExceptionEventArgs e)
        {
            ShowExceptionMessage((Exception)e.ExceptionObject);
        }

        public static void ShowExceptionMessage(Exception ex, string Message = null)
        {
            global::Logger.Error(ex.ToString());
            VDialog.Show((Message ?? ex.Message) + Environment.NewLine + Environment.NewLine + ex.GetType().FullName + ": " + ex.Message,
                         Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error);
        }
    }
}
