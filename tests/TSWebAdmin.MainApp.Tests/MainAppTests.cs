/*
 * Drives the management window and its dialogs through reflection against a settings file
 * rewritten before each test, then reads that file back the way the server does to check what was
 * saved. OpenWindow writes the given JSON with ResetSettings and then builds and shows MainWindow,
 * so the window loads those values. Tests then set controls, invoke private handlers with Call,
 * and answer any modal dialog from inside WithDialogs. Tests that need a reachable database start
 * SqlServerStandIn first and put its connection string into the settings.
 */
using System;
using System.IO;
using System.Security.Cryptography.X509Certificates;
using System.Windows.Forms;

using Microsoft.Extensions.Configuration;
using Newtonsoft.Json.Linq;

using TSWebAdmin.MainApp.Operations;
using TSWebAdmin.MainApp.Strings;

using Xunit;

using static TSWebAdmin.MainApp.Tests.Support;

namespace TSWebAdmin.MainApp.Tests
{
    public class MainAppTests
    {
        /// <summary>
        /// The settings are written before the window is built, and the load test checks the
        /// controls right after Show returns, so the values must be loaded by then.
        /// </summary>
        private static MainWindow OpenWindow(JObject settings)
        {
            ResetSettings(settings.ToString());
            var window = new MainWindow();
            window.Show();
            return window;
        }

        [Fact]
        public void InstallSavesTheHttpPortsThatTheServerListensOn()
        {
            // SqlServerStandIn is created first so its connection string can go into the settings,
            // and it is disposed after the window.
            using (var sql = new SqlServerStandIn())
            using (var window = OpenWindow(new JObject
            {
                ["ConnectionStrings"] = new JObject { ["DefaultConnection"] = sql.ConnectionString },
                ["Startup"] = new JObject { ["Http"] = "8085" }
            }))
            {
                // Two free ports joined by a comma, the same list form the Http key holds in the
                // load test ("8085,8086").
                string ports = FreePort() + "," + FreePort();
                window.tbPort.Text = ports;

                // Here the Windows service API is missing, so Start stops at the service install,
                // after the ports are saved and the connection was tested.
                Exception ex = Record.Exception(() => Call(window, "Start"));
                // Call goes through reflection, so anything Start throws arrives wrapped and the
                // test checks the inner exception; if Start threw nothing, ex is null and IsType
                // fails.
                Assert.IsType<DllNotFoundException>(ex?.InnerException);

                // Reading the key back proves the port list was written before Start reached the
                // step that threw.
                Assert.Equal(ports, ServerConfiguration().GetValue<string>("Startup:Http"));
            }
        }

        [Fact]
        public void InstallRefusesAPortOutOfRangeAndSavesNothing()
        {
            using (var window = OpenWindow(new JObject { ["Startup"] = new JObject { ["Http"] = "8085" } }))
            {
                // 70000 is above 65535, the highest TCP port, and the first entry is valid, so the
                // refusal must come from checking each entry.
                window.tbPort.Text = FreePort() + ",70000";
                string caption = null;
                // It starts as true, so the assertion only passes if Start really returned false.
                bool started = true;

                // Start shows an error box; WithDialogs records its caption and closes it so that
                // Start can return.
                WithDialogs(() => started = (bool)Call(window, "Start"), f => caption = f.Text);

                Assert.False(started);
                Assert.Equal(Resource.Error, caption);
                // The file still holds the original 8085, so nothing was written.
                Assert.Equal("8085", ServerConfiguration().GetValue<string>("Startup:Http"));
            }
        }

        /// <summary>
        /// The second row uses integrated security with no user, and the window then shows
        /// Resource.WindwosUser in the user box.
        /// </summary>
        [Theory]
        [InlineData("Data Source=db1;Initial Catalog=Tariscope;User ID=u1;Password=p", "u1")]
        [InlineData("Data Source=db1;Initial Catalog=Tariscope;Integrated Security=True", null)]
        public void LoadShowsTheSavedConnectionAndPorts(string connection, string user)
        {
            using (var window = OpenWindow(new JObject
            {
                ["ConnectionStrings"] = new JObject { ["DefaultConnection"] = connection },
                ["Startup"] = new JObject { ["Http"] = "8085,8086", ["Https"] = "8443" }
            }))
            {
                Assert.Equal("db1", window.SQLServerNameTxt.Text);
                Assert.Equal(user ?? Resource.WindwosUser, window.UserNameTxt.Text);
                Assert.Equal("8085,8086", window.tbPort.Text);
                // HttpsEnabled is absent, so the URL is built with http and the first port of the
                // list, 8085.
                Assert.Equal("http://localhost:8085/Home", Call(window, "GetURL"));
            }
        }

        [Fact]
        public void HttpsSetupSavesWhatTheServerReadsForItsListeners()
        {
            // HTTPS starts off and certificates start loading from a file, so every asserted value
            // must come from the dialog.
            using (var window = OpenWindow(new JObject
            {
                ["Startup"] = new JObject { ["Http"] = "8085", ["HttpsEnabled"] = false, ["Https"] = "443", ["LoadFromFile"] = true }
            }))
            {
                // The handler is called with a null sender; the dialog opens modally and onForm
                // fills its fields and clicks OK.
                WithDialogs(() => Call(window, "hTTPSSetupToolStripMenuItem_Click", null, EventArgs.Empty), f =>
                {
                    Field<CheckBox>(f, "cbEnabled").Checked = true;
                    Field<TextBox>(f, "tbPorts").Text = "9443,9444";
                    Field<RadioButton>(f, "rbStore").Checked = true;
                    // Store and location are chosen by enum name, but the saved settings are read
                    // back as integers and cast to the enums below.
                    Field<ComboBox>(f, "cbStore").SelectedItem = nameof(StoreName.My);
                    Field<ComboBox>(f, "cbLocation").SelectedItem = nameof(StoreLocation.LocalMachine);
                    Field<TextBox>(f, "tbCN").Text = "web.example";
                    Field<Button>(f, "btnOK").PerformClick();
                });

                IConfigurationRoot server = ServerConfiguration();
                Assert.True(server.GetValue<bool>("Startup:HttpsEnabled"));
                Assert.Equal("9443,9444", server.GetValue<string>("Startup:Https"));
                // Choosing the store radio button is expected to turn LoadFromFile off.
                Assert.False(server.GetValue<bool>("Startup:LoadFromFile"));
                Assert.Equal(StoreName.My, (StoreName)server.GetValue<int>("Startup:CertificateStore"));
                Assert.Equal(StoreLocation.LocalMachine, (StoreLocation)server.GetValue<int>("Startup:StoreLocation"));
                Assert.Equal("web.example", server.GetValue<string>("Startup:Host"));
                // With HTTPS on, the URL switches to https and the first HTTPS port, 9443.
                Assert.Equal("https://localhost:9443/Home", Call(window, "GetURL"));
            }
        }

        [Fact]
        public void HttpsSetupRefusesIncompleteCertificateSettings()
        {
            // A real temporary file, so the certificate path exists; it is deleted in finally even
            // if an assertion fails.
            string cert = Path.GetTempFileName();
            try
            {
                // Builds the dialog straight from its constructor with password "secret", types
                // confirm into tbConfirm, and returns the ValidateSettings message, where null
                // means the settings pass.
                string Check(bool enabled, string ports, string path, string confirm, bool fromFile, string cn = "")
                {
                    using (var dialog = new HTTPSSetup(enabled, false, ports, cn, path, "secret", 5, 2, fromFile))
                    {
                        Field<TextBox>(dialog, "tbConfirm").Text = confirm;
                        return (string)Call(dialog, "ValidateSettings");
                    }
                }

                Assert.Null(Check(true, "443", cert, "secret", true));
                // With HTTPS off, a bad port "x", an empty path and a mismatched password all
                // pass.
                Assert.Null(Check(false, "x", "", "other", true));
                Assert.Equal(Resource.CertNotFound, Check(true, "443", cert + ".missing", "secret", true));
                Assert.Equal(Resource.PasswordsNotMatch, Check(true, "443", cert, "other", true));
                // When fromFile is false no path is needed, but an empty CN is refused.
                Assert.Equal(Resource.CNEmpty, Check(true, "443", "", "secret", false));
                Assert.Null(Check(true, "443", "", "secret", false, "web.example"));
                // Each port in the list is checked, and the message names the bad entry, here "0".
                Assert.Equal(string.Format(Resource.IncorrectPortFormat, "0"), Check(true, "443,0", cert, "secret", true));
            }
            finally
            {
                File.Delete(cert);
            }
        }

        [Fact]
        public void RequestLogSettingsAreSavedUnderTheServersKeys()
        {
            // Empty settings, so the keys asserted below can only have been written by the dialog.
            using (var window = OpenWindow(new JObject()))
            {
                WithDialogs(() => Call(window, "kestrelLoggerToolStripMenuItem_Click", null, EventArgs.Empty), f =>
                {
                    var setup = (SetupKestrellLogger)f;
                    setup.cbEnabled.Checked = false;
                    setup.cbPeriod.SelectedIndex = 2;
                    // Setting DialogResult closes the modal dialog with OK, and since it is no
                    // longer None, WithDialogs does not close it a second time.
                    setup.DialogResult = DialogResult.OK;
                });

                IConfigurationRoot server = ServerConfiguration();
                // The default true makes the test fail when the key is absent instead of reading
                // false by default.
                Assert.False(server.GetValue<bool>("KestrelLogger", true));
                // 2 is KestrelLogPeriod.Everymonth on the server.
                Assert.Equal(2, server.GetValue<int>("KestrelLoggerPeriod"));
            }
        }

        [Fact]
        public void LanguageListMatchesTheCultureOfEachEntry()
        {
            using (var dialog = new ChangeLanguage())
            {
                var list = Field<ComboBox>(dialog, "cbLang");
                // Each culture name is selected and must show its English name and map back to the
                // same culture.
                foreach (var pair in new[] { ("en-US", "English"), ("uk-UA", "Ukrainian"), ("de-DE", "German"), ("ru-RU", "Russian") })
                {
                    dialog.SetLanguage(pair.Item1);
                    Assert.Equal(pair.Item2, list.SelectedItem);
                    Assert.Equal(pair.Item1, dialog.GetSelectedLanguage());
                }
            }
        }

        [Fact]
        public void AMissingDatabaseToolIsReportedAndTheWindowComesBack()
        {
            using (var owner = new Form())
            {
                owner.Show();
                string caption = null;

                // The unknown tool name makes Launch show an error box, whose caption is recorded;
                // afterwards the owner must be visible again.
                WithDialogs(() => DatabaseUtility.Launch(owner, "NoSuchTool"), f => caption = f.Text);

                Assert.Equal(Resource.Error, caption);
                Assert.True(owner.Visible);
            }
        }

        [Fact]
        public void LongDistanceCodeAloneOffersTheFormatBuiltFromIt()
        {
            // The form is created without settings of its own, from an empty JSON object.
            ResetSettings("{}");
            using (var form = new MigrateTelephones())
            {
                Field<TextBox>(form, "tbCountryCode").Text = "7";
                Field<TextBox>(form, "tbRegionCode").Text = "495";
                // Country code, region code and long-distance prefix are filled in, but no
                // international prefix, so only cbInter is expected to be enabled.
                Field<TextBox>(form, "tbLongDistance").Text = "8";

                Assert.True(Field<CheckBox>(form, "cbInter").Enabled);
                Assert.False(Field<CheckBox>(form, "cbLongInter").Enabled);
            }
        }
    }
}
