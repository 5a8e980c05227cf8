using System;
using System.Diagnostics;
using System.IO;
using System.Windows.Forms;

using TSWebAdmin.MainApp.Strings;

namespace TSWebAdmin.MainApp
{
    /// <summary>
    /// Starts one of the database tools (DatabaseAttach, tsDBRestore, tsMoveDatabase) that lie
    /// beside this program and waits for it; the owner window is hidden while the tool runs.
    /// </summary>
    public static class DatabaseUtility
    {
        public static string GetPath(string utility) =>
            Path.Combine(AppDomain.CurrentDomain.BaseDirectory, utility + ".exe");

        public static void Launch(Form owner, string utility)
        {
            try
            {
                using (Process process = Process.Start(new ProcessStartInfo(GetPath(utility))
                {
                    UseShellExecute = false,
                    WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory
                }))
                {
                    owner.Hide();
                    process.WaitForExit();
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(owner, ex.Message + "\n" + GetPath(utility), Resource.Error, MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
            finally
            {
                owner.Show();
            }
        }
    }
}
