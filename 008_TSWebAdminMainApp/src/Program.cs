/*
 * Entry point: it ensures the settings file exists, applies the saved start language to this and
 * later threads, then shows the main window and runs the message loop.
 */
using System;
using System.Globalization;
using System.IO;
using System.Threading;
using System.Windows.Forms;

using TSWebAdmin.MainApp.Strings;

using QuataRo.Speech.AppSettings;

namespace TSWebAdmin.MainApp
{
    internal static class Program
    {
        /// <summary>
        /// The main entry point for the application.
        /// </summary>
        [STAThread]
        private static void Main(string[] args)
        {
            // On a first run the file gets an empty JSON object, so AppSettingsStream has a file
            // to read.
            if (!File.Exists(MainWindow.ConfigPath))
            {
                Directory.CreateDirectory(Path.GetDirectoryName(MainWindow.ConfigPath)!);
                File.WriteAllText(MainWindow.ConfigPath, "{}");
            }

            Application.SetCompatibleTextRenderingDefault(false);
            // An error of a click (Install's service calls, say) is shown and the window stays open.
            Application.ThreadException += (sender, e) => MessageBox.Show(e.Exception.Message, Resource.Error, MessageBoxButtons.OK, MessageBoxIcon.Error);
            using (var configuration = new AppSettingsStream(MainWindow.ConfigPath))
            {
                // A saved StartLang wins; otherwise the current UI culture name is used, and an
                // unknown name makes GetCultureInfo throw.
                var lang = CultureInfo.GetCultureInfo(
                    configuration.Read("StartLang", Thread.CurrentThread.CurrentUICulture.Name) ?? Thread.CurrentThread.CurrentUICulture.Name
                );

                Thread.CurrentThread.CurrentUICulture = new CultureInfo(lang.Name);
                CultureInfo.DefaultThreadCurrentCulture = lang;
                CultureInfo.DefaultThreadCurrentUICulture = lang;

                // Run has no form argument, so closing MainWindow does not end the loop; the
                // settings stream stays open until Run returns.
                new MainWindow().Show();
                Application.Run();
            }
        }
    }
}
