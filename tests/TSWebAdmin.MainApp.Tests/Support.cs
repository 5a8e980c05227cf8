/*
 * Helpers for the window tests: answering modal dialogs, calling private methods and reading
 * private fields by reflection, rewriting the settings file, and picking free ports. All tests
 * share the one file at MainWindow.ConfigPath and the process-wide Application.OpenForms list, so
 * the assembly attribute turns parallel test runs off.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Reflection;
using System.Windows.Forms;

using Microsoft.Extensions.Configuration;

using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace TSWebAdmin.MainApp.Tests
{
    internal static class Support
    {
        /// <summary>
        /// Runs body; every form that opens meanwhile (dialogs, message boxes) is handed to onForm
        /// once, from a timer of the modal loop, and closed if onForm leaves it open.
        /// </summary>
        public static void WithDialogs(Action body, Action<Form> onForm)
        {
            // Forms already open are marked as seen, so only forms opened by body reach onForm.
            var seen = new HashSet<Form>(Application.OpenForms.Cast<Form>());
            // A WinForms timer ticks through the message loop, and a modal dialog runs its own
            // loop, so Tick still fires while body is blocked in ShowDialog.
            using (var timer = new Timer { Interval = 100 })
            {
                timer.Tick += (s, e) =>
                {
                    // The list is copied because onForm and Close change OpenForms while it is
                    // being walked.
                    foreach (Form form in Application.OpenForms.Cast<Form>().ToList())
                    {
                        // seen.Add is false for a form handled before, so each form is passed
                        // once; a form that is not yet visible waits for a later tick.
                        if (form.Visible && seen.Add(form))
                        {
                            onForm(form);
                            // A form whose DialogResult was set closes itself; any other one is
                            // closed so body can return.
                            if (form.Visible && form.DialogResult == DialogResult.None) form.Close();
                        }
                    }
                };
                timer.Start();
                body();
            }
        }

        /// <summary>
        /// Looks the method up by name on the runtime type, private ones included; exceptions
        /// thrown by the method come back wrapped by Invoke.
        /// </summary>
        public static object Call(object target, string method, params object[] args) =>
            target.GetType().GetMethod(method, BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public).Invoke(target, args);

        public static T Field<T>(object target, string field) =>
            (T)target.GetType().GetField(field, BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public).GetValue(target);

        /// <summary>
        /// The directory is created first so the write also works on a fresh machine.
        /// </summary>
        public static void ResetSettings(string json)
        {
            Directory.CreateDirectory(Path.GetDirectoryName(MainWindow.ConfigPath));
            File.WriteAllText(MainWindow.ConfigPath, json);
        }

        /// <summary>The settings file read the way the server's Program reads it.</summary>
        public static IConfigurationRoot ServerConfiguration() =>
            new ConfigurationBuilder().AddJsonFile(MainWindow.ConfigPath, optional: false).Build();

        /// <summary>
        /// Port 0 lets the system choose a free port, and the listener is stopped so the caller can
        /// bind it.
        /// </summary>
        public static int FreePort()
        {
            var probe = new TcpListener(IPAddress.Loopback, 0);
            probe.Start();
            int port = ((IPEndPoint)probe.LocalEndpoint).Port;
            probe.Stop();
            return port;
        }
    }
}
