using System;
using System.Diagnostics;
using System.IO;
using System.Windows.Forms;

using TSWebAdmin.MainApp.Strings;

namespace TSWebAdmin.MainApp
{
    /// <summary>
    /// Starts one of the database tools (DatabaseAttach, tsDBRestore, tsMoveDatabase) that lie
    /// beside this program; the owner window is hidden until the tool exits.
    /// </summary>
    public static class DatabaseUtility
    {
        public static string GetPath(string utility) =>
            Path.Combine(AppDomain.CurrentDomain.BaseDirectory, utility + ".exe");

        public static void Launch(Form owner, string utility)
        {
            try
            {
                // The tool's exit is awaited by its Exited event, so the owner's message loop keeps
                // running (and its menu closes) while the tool has the screen.
                Process process = new Process
                {
                    StartInfo = new ProcessStartInfo(GetPath(utility))
                    {
                        UseShellExecute = false,
                        WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory
                    },
                    EnableRaisingEvents = true
                };
                process.Exited += (sender, e) => owner.BeginInvoke((Action)(() =>
                {
                    process.Dispose();
                    owner.Show();
                }));
                process.Start();
                owner.Hide();
            }
            catch (Exception ex)
            {
                MessageBox.Show(owner, ex.Message + "\n" + GetPath(utility), Resource.Error, MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }
    }
}
