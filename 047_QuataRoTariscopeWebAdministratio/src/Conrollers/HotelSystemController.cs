/*
 * Serves the web pages and JSON endpoints that control the hotel systems service: it reports
 * whether the service is online, starts and stops it, lists and edits its script files, and
 * configures its data source. Connection settings are edited in two stages. Each source type has a
 * GET/POST pair that keeps a draft, serialized to XML, in the session under that source's name.
 * Save then reads the draft for the chosen source, merges it with the general options and writes
 * the whole configuration file. When a settings form is opened, a session draft takes priority
 * over the saved configuration.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.IO.Ports;
using System.Linq;
using Microsoft.AspNetCore.Authorization;
using Microsoft.AspNetCore.Mvc;
using QuataRo.Shared.Extensions;
using QuataRo.Tariscope.Common;
using QuataRo.Tariscope.WebAdministration.Controllers.Base;
using QuataRo.Tariscope.WebAdministration.Filters;
using QuataRo.Tariscope.WebAdministration.Helpers;
using QuataRo.Tariscope.WebAdministration.HostedServices;
using QuataRo.Tariscope.WebAdministration.Managers;
using QuataRo.Tariscope.WebAdministration.Models;
using QuataRo.Tariscope.WebAdministration.Models.CallExport;
using QuataRo.Tariscope.WebAdministration.Server.Services;
using QuataRo.Tariscope.WebAdministration.Settings;
using QuataRo.Tariscope.WebAdministration.Share;

namespace QuataRo.Tariscope.WebAdministration.Conrollers
{
    [ServiceFilter(typeof(AccessMenuItems))]
    [TypeFilter(typeof(LicenseOverflowGlobal))]
    public class HotelSystemController : BaseManagementController
    {
        /// <summary>
        /// Used only to check whether the service is online, under the name "TariscopHotelSystems".
        /// </summary>
        private readonly MainServer mainServer;
        /// <summary>
        /// Starts and stops the hotel systems service for Run and Stop.
        /// </summary>
        private readonly KestrelLauncher kestrelLauncher;

        /// <summary>
        /// Each of these strings serves three purposes: it is the session key for that source's
        /// draft, the value stored in DataSource, and the name Save passes to
        /// GetEmptyModelSettingsByName. Changing one string breaks the link between the draft, the
        /// saved configuration and the model lookup.
        /// </summary>
        private const string RLOGIN_CLIENT_KEY = "Rlogin client";
        private const string SERIAL_PORT_KEY = "Serial port";
        private const string SSH_CLIENT_KEY = "SSH Client";
        private const string TCP_CLIENT_KEY = "TCP Client";
        private const string TCP_SERVER_KEY = "TCP";
        private const string ASTERISK_AMI_KEY = "Asterisk AMI";

        public HotelSystemController(MainServer mainServer, KestrelLauncher kestrelLauncher)
        {
            this.mainServer = mainServer;
            this.kestrelLauncher = kestrelLauncher;
        }

        [Route("HotelSystem")]
        public IActionResult Index() =>
            View();

        [Route("HotelSystem/SvcInfo")]
        [HttpPost]
        public IActionResult GetSvcInfo() =>
            Json(new { isOn = mainServer.IsOnline("TariscopHotelSystems") });

        [Route("HotelSystem/Run")]
        [Authorize(Roles = "admin")]
        [HttpPost]
        public IActionResult Run()
        {
            // The action is logged before the launch, so the entry is written even if starting
            // fails.
            LogHelper.WriteStatus(User, this, "Run tariscope hotel systems service.");
            kestrelLauncher.RunHotelSystems();
            // The service is registered under "TS.HOTELS", which is a different name from the one
            // IsOnline checks. Stop must remove this same name.
            ServicesCareHostedService.AddService("TS.HOTELS");
            return Json(new { runed = true });
        }

        [Route("HotelSystem/Stop")]
        [Authorize(Roles = "admin")]
        [HttpPost]
        public IActionResult Stop()
        {
            LogHelper.WriteStatus(User, this, "Stop tariscope hotel systems service.");
            kestrelLauncher.StopHotelSystems();
            ServicesCareHostedService.RemoveService("TS.HOTELS");
            // Stop returns the same runed = true payload as Run, so the client cannot tell the two
            // replies apart.
            return Json(new { runed = true });
        }

        [Route("HotelSystem/Settings")]
        public IActionResult Settings()
        {
            // The form is editable only while the service is not online, so settings are changed
            // while it is stopped.
            ViewBag.Editable = !mainServer.IsOnline("TariscopHotelSystems");

            try
            {

                // Keeps only names whose last characters are "vb" or "cs". Each key is the path as
                // returned by GetFiles, which the view sends back to GetEditor and SaveScript;
                // each value is the bare file name shown to the user.
                ViewBag.Scripts = Directory.GetFiles(TariscopeSettings.Paths.HotelSystemsScripts)
                .Where(x => x.EndsWith("vb") || x.EndsWith("cs"))
                .ToDictionary(x => x, y => Path.GetFileName(y));
            }
            catch
            {
                // Any failure, such as a missing or unreadable scripts folder, leaves the script
                // list empty instead of breaking the page.
                ViewBag.Scripts = new Dictionary<string, string>();
            }

            return View("Settings");
        }

        [Route("HotelSystem/GetSettings")]
        [HttpPost]
        public IActionResult GetSettings()
        {
            // Returns only the general options. The source-specific connection settings are
            // fetched separately through the CS_ endpoints.
            var settings = ConfigurationLoader.Load<CallExportSettings>(TariscopeSettings.Configurations.HotelSystemsConfigPath);
            return Json(new
            {
                result = true,
                dataSource = settings.DataSource,
                autoOpenDataSource = settings.AutoOpenDataSource,
                logLvl = (int)settings.LogLevel,
                scriptName = settings.ScriptName
            });
        }

        [Authorize(Roles = "admin")]
        [Route("HotelSystem/GetEditor")]
        public IActionResult GetEditor(string file)
        {
            // The path must resolve inside the scripts folder and exist on disk. Otherwise, or
            // when the extension is neither "cs" nor "vb", the reply is 404.
            if (IsInScriptsFolder(file) && System.IO.File.Exists(file))
            {
                var content = System.IO.File.ReadAllText(file);
                // The file's suffix selects the editor: C-like highlighting for "cs" and Visual
                // Basic highlighting for "vb".
                if (file.EndsWith("cs"))
                {
                    return PartialView(@"Editors/CLikeEditor", content);
                }
                else if (file.EndsWith("vb"))
                {
                    return PartialView(@"Editors/VBEditor", content);
                }
            }

            return StatusCode(404);
        }

        [Route("HotelSystem/SaveScript")]
        [Authorize(Roles = "admin")]
        [HttpPost]
        public IActionResult SaveScript(string name, [FromForm] string code)
        {
            // Paths outside the scripts folder are rejected before anything is written. A name
            // inside the folder that does not exist yet is accepted and creates a new file.
            if (!IsInScriptsFolder(name))
            {
                return Json(new { result = false });
            }

            // An existing file is deleted and then written again, so the whole script is replaced
            // by the posted text.
            if (System.IO.File.Exists(name))
            {
                System.IO.File.Delete(name);
            }

            using (StreamWriter scriptWriter = System.IO.File.CreateText(name))
            {
                scriptWriter.Write(code);
            }

            // Only the file name is logged, not the full path.
            LogHelper.WriteStatus(User, this, $"Script - '{Path.GetFileName(name)}' was editing.");
            return Json(new { result = true });
        }

        [Authorize(Roles = "admin")]
        [Route("HotelSystem/Settings/RLogin")]
        [HttpGet]
        public IActionResult CS_RLogin()
        {
            // The configuration is decrypted before DataSourceSettings is read, so FromXml
            // receives the decrypted XML.
            var settings = ConfigurationLoader.Load<CallExportSettings>(TariscopeSettings.Configurations.HotelSystemsConfigPath);

            settings.Decrypt();

            RLoginClientSourceSettings sourceSettings = new();
            var partialModel = HttpContext.Session.GetStringV(RLOGIN_CLIENT_KEY);
            // An unsaved draft in the session wins. The saved settings are used only when the
            // saved DataSource is this same source type. Otherwise the form opens with a new,
            // empty model.
            if (!string.IsNullOrWhiteSpace(partialModel))
            {
                sourceSettings = sourceSettings.FromXml(partialModel);
            }
            else if (settings.DataSource == RLOGIN_CLIENT_KEY)
            {
                sourceSettings = sourceSettings.FromXml(settings.DataSourceSettings);
            }

            return PartialView("ConnectionSettings/RLoginClient", sourceSettings);
        }

        [Authorize(Roles = "admin")]
        [Route("HotelSystem/Settings/RLogin")]
        [HttpPost]
        public IActionResult CS_RLogin(RLoginClientSourceSettings model)
        {
            // Only the session draft is updated. Nothing reaches the configuration file until Save
            // is posted with DataSource equal to "Rlogin client".
            HttpContext.Session.SetStringV(RLOGIN_CLIENT_KEY, model.ToXml());
            return Json(0);
        }

        [Authorize(Roles = "admin")]
        [Route("HotelSystem/Settings/SerialPort")]
        [HttpGet]
        public IActionResult CS_SerialPort()
        {
            // Only ports whose names begin with "COM" are offered, so names of other forms are
            // dropped from the list.
            var portNames = SerialPort.GetPortNames().Where(port => port.StartsWith(@"COM")).ToList();
            // Fixed lists of choices for the view's drop-downs, held in ViewBag as BoundRate and
            // DataBits.
            List<int> boundRate = new List<int>() { 75, 110, 134, 150, 300, 600, 1200, 2400, 4800, 9600, 14400, 19200, 28800, 38400, 57600, 128000, 256000 };
            List<int> dataBits = new() { 4, 5, 6, 7, 8 };

            ViewBag.Ports = portNames;
            ViewBag.BoundRate = boundRate;
            ViewBag.DataBits = dataBits;

            var settings = ConfigurationLoader.Load<CallExportSettings>(TariscopeSettings.Configurations.HotelSystemsConfigPath);
            settings.Decrypt();

            SerialSourceSettings sourceSettings = new();
            var partialModel = HttpContext.Session.GetStringV(SERIAL_PORT_KEY);
            if (!string.IsNullOrWhiteSpace(partialModel))
            {
                sourceSettings = sourceSettings.FromXml(partialModel);
            }
            else if (settings.DataSource == SERIAL_PORT_KEY)
            {
                sourceSettings = sourceSettings.FromXml(settings.DataSourceSettings);
            }

            return PartialView("ConnectionSettings/SerialPort", sourceSettings);
        }

        [Authorize(Roles = "admin")]
        [Route("HotelSystem/Settings/SerialPort")]
        [HttpPost]
        public IActionResult CS_SerialPort(SerialSourceSettings model)
        {
            // The draft is kept under "Serial port" until Save persists it.
            HttpContext.Session.SetStringV(SERIAL_PORT_KEY, model.ToXml());
            return Json(0);
        }

        [Authorize(Roles = "admin")]
        [Route("HotelSystem/Settings/SSHClient")]
        [HttpGet]
        public IActionResult CS_SSHClient()
        {
            var settings = ConfigurationLoader.Load<CallExportSettings>(TariscopeSettings.Configurations.HotelSystemsConfigPath);
            settings.Decrypt();

            // Follows the same order as the other sources: the session draft first, then the saved
            // settings if the saved source is "SSH Client", then an empty model.
            SSHClientSourceSettings sourceSettings = new();
            var partialModel = HttpContext.Session.GetStringV(SSH_CLIENT_KEY);
            if (!string.IsNullOrWhiteSpace(partialModel))
            {
                sourceSettings = sourceSettings.FromXml(partialModel);
            }
            else if (settings.DataSource == SSH_CLIENT_KEY)
            {
                sourceSettings = sourceSettings.FromXml(settings.DataSourceSettings);
            }

            return PartialView("ConnectionSettings/SSHClient", sourceSettings);
        }

        [Authorize(Roles = "admin")]
        [Route("HotelSystem/Settings/SSHClient")]
        [HttpPost]
        public IActionResult CS_SSHClient(SSHClientSourceSettings model)
        {
            // Stores the draft only. Save is required to persist it.
            HttpContext.Session.SetStringV(SSH_CLIENT_KEY, model.ToXml());
            return Json(0);
        }

        [Authorize(Roles = "admin")]
        [Route("HotelSystem/Settings/TCPIPClient")]
        [HttpGet]
        public IActionResult CS_TCPIPClient()
        {
            var settings = ConfigurationLoader.Load<CallExportSettings>(TariscopeSettings.Configurations.HotelSystemsConfigPath);
            settings.Decrypt();

            TCPClientSourceSettings sourceSettings = new();
            var partialModel = HttpContext.Session.GetStringV(TCP_CLIENT_KEY);
            if (!string.IsNullOrWhiteSpace(partialModel))
            {
                sourceSettings = sourceSettings.FromXml(partialModel);
            }
            else if (settings.DataSource == TCP_CLIENT_KEY && !string.IsNullOrWhiteSpace(settings.DataSourceSettings))
            {
                sourceSettings = sourceSettings.FromXml(settings.DataSourceSettings);
            }

            return PartialView("ConnectionSettings/TCPIPClient", sourceSettings);
        }

        [Authorize(Roles = "admin")]
        [Route("HotelSystem/Settings/TCPIPClient")]
        [HttpPost]
        public IActionResult CS_TCPIPClient(TCPClientSourceSettings model)
        {
            // Stored under "TCP Client", which is the DataSource value Save expects for this
            // source.
            HttpContext.Session.SetStringV(TCP_CLIENT_KEY, model.ToXml());

            return Json(0);
        }

        [Authorize(Roles = "admin")]
        [Route("HotelSystem/Settings/TCPIPServer")]
        [HttpGet]
        public IActionResult CS_TCPIPServer()
        {
            var settings = ConfigurationLoader.Load<CallExportSettings>(TariscopeSettings.Configurations.HotelSystemsConfigPath);
            settings.Decrypt();

            TCPServerSourceSettings sourceSettings = new();
            // The key here is "TCP", not "TCP Server", so the saved DataSource for this source
            // type is "TCP".
            var partialModel = HttpContext.Session.GetStringV(TCP_SERVER_KEY);
            if (!string.IsNullOrWhiteSpace(partialModel))
            {
                sourceSettings = sourceSettings.FromXml(partialModel);
            }
            else if (settings.DataSource == TCP_SERVER_KEY)
            {
                sourceSettings = sourceSettings.FromXml(settings.DataSourceSettings);
            }

            return PartialView("ConnectionSettings/TCPIPServer", sourceSettings);
        }

        [Authorize(Roles = "admin")]
        [Route("HotelSystem/Settings/TCPIPServer")]
        [HttpPost]
        public IActionResult CS_TCPIPServer(TCPServerSourceSettings model)
        {
            // Kept in the session until Save is posted with DataSource "TCP".
            HttpContext.Session.SetStringV(TCP_SERVER_KEY, model.ToXml());

            return Json(0);
        }

        [Authorize(Roles = "admin")]
        [Route("HotelSystem/Settings/AsteriskAMI")]
        [HttpGet]
        public IActionResult CS_AsteriskAMI()
        {
            var settings = ConfigurationLoader.Load<CallExportSettings>(TariscopeSettings.Configurations.HotelSystemsConfigPath);
            settings.Decrypt();

            AsteriskAmiSourceSettings sourceSettings = new();
            // The same lookup order again: the session draft, then the saved settings for
            // "Asterisk AMI", then an empty model.
            var partialModel = HttpContext.Session.GetStringV(ASTERISK_AMI_KEY);
            if (!string.IsNullOrWhiteSpace(partialModel))
            {
                sourceSettings = sourceSettings.FromXml(partialModel);
            }
            else if (settings.DataSource == ASTERISK_AMI_KEY)
            {
                sourceSettings = sourceSettings.FromXml(settings.DataSourceSettings);
            }

            return PartialView("ConnectionSettings/AsteriskAMI", sourceSettings);
        }

        [Authorize(Roles = "admin")]
        [Route("HotelSystem/Settings/AsteriskAMI")]
        [HttpPost]
        public IActionResult CS_AsteriskAMI(AsteriskAmiSourceSettings model)
        {
            // Saved only in the session. Save writes it to the configuration file.
            HttpContext.Session.SetStringV(ASTERISK_AMI_KEY, model.ToXml());

            return Json(0);
        }

        [Authorize(Roles = "admin")]
        [Route("HotelSystem/Settings/Save")]
        [HttpPost]
        public IActionResult Save(string DataSource, bool AutoOpenDataSource, string ScriptName, int LogLevel)
        {
            // The configuration is decrypted first so that values kept from the existing
            // configuration are handled in the same form as the new values. It is encrypted again
            // just before it is written.
            var settings = ConfigurationLoader.Load<CallExportSettings>(TariscopeSettings.Configurations.HotelSystemsConfigPath);
            settings.Decrypt();
            settings.ScriptName = ScriptName;
            // The integer from the form is cast straight to LogLevels, as GetSettings sends it out
            // as (int)settings.LogLevel.
            settings.LogLevel = (LogLevels)LogLevel;
            settings.AutoOpenDataSource = AutoOpenDataSource;


            // The source name selects the model type. An unknown name gives null, and with no
            // draft in the session the request returns result = false and nothing is saved.
            ISourceSettings model = GetEmptyModelSettingsByName(DataSource);
            var partialModel = HttpContext.Session.GetStringV(DataSource);
            if (!string.IsNullOrWhiteSpace(partialModel))
            {
                // Set loads the XML draft into the model and returns the model to use. If the
                // session holds nothing for a known source, the new, empty model is stored
                // instead, which replaces any earlier settings for that source.
                model = model.Set(partialModel);
            }
            else if (model is null)
            {
                return Json(new { result = false });
            }

            settings.DataSource = DataSource;
            // Get serializes the chosen model back into the text kept as DataSourceSettings.
            settings.DataSourceSettings = model.Get();

            // Encryption happens after every field is assigned, so the file is written in
            // encrypted form. Moving this call after Save would write plain values.
            settings.Encrypt();

            ConfigurationLoader.Save(TariscopeSettings.Configurations.HotelSystemsConfigPath, settings);

            LogHelper.WriteStatus(User, this, $"Save settings for hotel systems service.");

            return Json(new { result = true });
        }

        [NonAction]
        private static bool IsInScriptsFolder(string file)
        {
            // A null, empty or whitespace-only path is rejected before any path resolution.
            if (string.IsNullOrWhiteSpace(file))
            {
                return false;
            }

            var baseDir = TariscopeSettings.Paths.HotelSystemsScripts;
            // An empty setting means the current working directory. Relative paths are resolved
            // against that same directory by GetFullPath.
            var root = Path.GetFullPath(string.IsNullOrEmpty(baseDir) ? "." : baseDir);
            // A trailing separator is required so that the prefix test matches whole folder names.
            // For example, with root "C:\scripts\", "C:\scripts2\a.cs" does not match, while
            // "C:\scripts\a.cs" does.
            if (!root.EndsWith(Path.DirectorySeparatorChar.ToString()) && !root.EndsWith(Path.AltDirectorySeparatorChar.ToString()))
            {
                root += Path.DirectorySeparatorChar;
            }

            // GetFullPath collapses ".." segments before the test, so "C:\scripts\..\x.cs" becomes
            // "C:\x.cs" and fails the prefix check.
            var full = Path.GetFullPath(file);
            // The comparison ignores case, so "C:\Scripts\a.cs" counts as inside "c:\scripts\".
            return full.StartsWith(root, StringComparison.OrdinalIgnoreCase);
        }

        [NonAction]
        private ISourceSettings GetEmptyModelSettingsByName(string Name)
        {
            // The case labels are the same constants used as session keys, so Save can find the
            // right model type from the posted DataSource name.
            switch (Name)
            {
                case RLOGIN_CLIENT_KEY: return new RLoginClientSourceSettings();
                case SERIAL_PORT_KEY: return new SerialSourceSettings();
                case SSH_CLIENT_KEY: return new SSHClientSourceSettings();
                case TCP_CLIENT_KEY: return new TCPClientSourceSettings();
                case TCP_SERVER_KEY: return new TCPServerSourceSettings();
                case ASTERISK_AMI_KEY: return new AsteriskAmiSourceSettings();
                // Unknown names return null, and Save treats that as a failed request when there
                // is no session draft.
                default: return null;
            }
        }
    }
}
