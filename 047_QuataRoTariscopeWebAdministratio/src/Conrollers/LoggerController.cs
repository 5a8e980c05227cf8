/*
 * Serves admin-only pages that show, tail, clear and download service log files, picking the file
 * from a Type and optional Name given in the route. Index makes a fresh GUID per page view and
 * stores a read offset of 0 under it in session; each ReadLog call for that GUID resumes from the
 * stored offset and writes the advanced one back, so two open pages track separate positions. The
 * injected LogReaderManager is reused by setting its LogFile (and, for clearing, ClearLogMsg)
 * before each read or clear call. GetLogFile maps Type to a path and returns an empty string for
 * unknown types.
 */
using System;
using System.Collections.Generic;
using System.IO;
using Microsoft.AspNetCore.Authorization;
using Microsoft.AspNetCore.Http;
using Microsoft.AspNetCore.Mvc;
using QuataRo.Tariscope.WebAdministration.Controllers.Base;
using QuataRo.Tariscope.WebAdministration.Helpers;
using QuataRo.Tariscope.WebAdministration.Managers;
using QuataRo.Tariscope.WebAdministration.Models;
using QuataRo.Tariscope.WebAdministration.Resources;
using QuataRo.Tariscope.WebAdministration.Settings;

namespace QuataRo.Tariscope.WebAdministration.Conrollers
{
    [Authorize(Roles = "admin")]
    public class LoggerController : BaseManagementController
    {
        private readonly LogReaderManager logReaderManager;
        private readonly IHttpContextAccessor accessor;

        public LoggerController(LogReaderManager logReaderManager, IHttpContextAccessor accessor)
        {
            this.logReaderManager = logReaderManager;
            this.accessor = accessor;
        }

        [Route("Logger/{Type}/{Name?}")]
        public ActionResult Index(string Type, string Name)
        {
            var id = Guid.NewGuid().ToString();

            // The GUID keys this view's read offset in session and is sent back by the page as the
            // ID segment of the Read route.
            ViewBag.ID = id;
            ViewBag.Type = Type;
            // A blank Name becomes "-" because the Read and Clear routes need a non-empty Name
            // segment; fixed-file types ignore Name anyway.
            ViewBag.Name = string.IsNullOrWhiteSpace(Name) ? "-" : Name;
            ViewBag.Title = GetTitle(Type, Name);
            ViewBag.IsRemoteObserver = Type == "RemoteObserver";

            // Starting at 0 means the first ReadLog call reads from the beginning of the file.
            HttpContext.Session.SetLong(id, 0);
            return View();
        }

        [Route("Logger/Read/{ID}/{Type}/{Name}")]
        [HttpPost]
        public IActionResult ReadLog(string ID, string Type, string Name, bool Append = false)
        {
            // LogFile has to be set before reading, since the manager reads whichever file was
            // last assigned.
            logReaderManager.LogFile = GetLogFile(Type, Name);

            // The offset goes in by ref, and the value it holds after the read is saved so the
            // next poll continues from there; a missing session entry gives whatever GetLong
            // returns for an absent key.
            long lastReadLogFilePosition = HttpContext.Session.GetLong(ID);
            List<string> text = logReaderManager.ReadLogLines(ref lastReadLogFilePosition, Append);
            HttpContext.Session.SetLong(ID, lastReadLogFilePosition);

            return Json(new { success = true, data = text });
        }

        [Route("Logger/Clear/{Type}/{Name}")]
        [HttpPost]
        public IActionResult ClearLog(string Type, string Name)
        {
            logReaderManager.LogFile = this.GetLogFile(Type, Name);
            // The clear message carries the current user's name after a " | " separator.
            logReaderManager.ClearLogMsg = Resource.ClearLogMessage + " | " + User.Identity.Name;

            // The clear is logged with the caller's remote IP before the file is cleared, so it is
            // logged even if ClearLogFile then reports failure.
            LogHelper.WriteSecurityLogStatus(User, this, accessor.HttpContext.Connection.RemoteIpAddress.ToString());

            return Json(new { success = logReaderManager.ClearLogFile() });
        }

        [Route("Logger/Download/{Type}/{Name}")]
        [HttpGet]
        public FileResult DownloadLog(string Type, string Name)
        {
            var logFile = GetLogFile(Type, Name);
            // An unknown Type yields an empty path, which fails this check and falls through to
            // the placeholder download.
            if (System.IO.File.Exists(logFile))
            {
                byte[] fileBytes = System.IO.File.ReadAllBytes(logFile);
                LogHelper.WriteStatus(User, this, "Download log.");

                return File(fileBytes, "application/octet-stream", Path.GetFileName(logFile));
            }
            // With no file, the response is still a download: a one-space "empty.log" instead of
            // an error.
            return File(System.Text.Encoding.UTF8.GetBytes(" "), "application/octet-stream", "empty.log");
        }

        [NonAction]
        private string GetLogFile(string Type, string Name)
        {
            // Fixed service types build "<LogPath>/<configured name>.log" and ignore Name; only
            // the observer types use Name as the file name.
            string logFile;
            switch (Type)
            {
                case "Main":
                    logFile = Path.Combine(TariscopeSettings.Logs.LogPath, $"{TariscopeSettings.Logs.MainLogFile}.log");
                    break;
                case "Observer":
                    // Name comes straight from the URL, so observer paths go through
                    // CombineWithinFolder to stay inside their folder.
                    logFile = CombineWithinFolder(TariscopeSettings.Logs.ObserversLogPath, $"{Name}.log");
                    break;
                case "RemoteObserver":
                    logFile = CombineWithinFolder(TariscopeSettings.Logs.ObserversRemoteLogPath, $"{Name}.log");
                    break;
                case "Reporter":
                    logFile = Path.Combine(TariscopeSettings.Logs.LogPath, $"{TariscopeSettings.Logs.ReporterLogFile}.log");
                    break;
                case "Scheduler":
                    logFile = Path.Combine(TariscopeSettings.Logs.LogPath, $"{TariscopeSettings.Logs.SchedulerLogFile}.log");
                    break;
                case "Watchdog":
                    logFile = Path.Combine(TariscopeSettings.Logs.LogPath, $"{TariscopeSettings.Logs.WatchdogLogFile}.log");
                    break;
                case "Prediction":
                    logFile = Path.Combine(TariscopeSettings.Logs.LogPath, $"{TariscopeSettings.Logs.ForecastingLogFile}.log");
                    break;
                case "Guardian":
                    logFile = Path.Combine(TariscopeSettings.Logs.LogPath, $"{TariscopeSettings.Logs.GuardianLogFile}.log");
                    break;
                case "HotelSystems":
                    logFile = Path.Combine(TariscopeSettings.Logs.LogPath, $"{TariscopeSettings.Logs.HotelSystemsLogFile}.log");
                    break;
                default:
                    logFile = string.Empty;
                    break;
            }
            return logFile;
        }

        [NonAction]
        private static string CombineWithinFolder(string folder, string fileName)
        {
            // A null folder is treated as relative to the current directory, both here and in the
            // "." used for the base.
            var combined = Path.Combine(folder ?? string.Empty, fileName);
            var baseFull = Path.GetFullPath(string.IsNullOrEmpty(folder) ? "." : folder);
            // The trailing separator stops a sibling folder from matching as a prefix: with base
            // "C:\logs", "C:\logs2\a.log" would pass a plain StartsWith check but fails against
            // "C:\logs\".
            baseFull = Path.TrimEndingDirectorySeparator(baseFull) + Path.DirectorySeparatorChar;
            var fullPath = Path.GetFullPath(combined);
            // Example: folder "C:\logs" and Name "..\x" give "C:\logs\..\x.log", which resolves to
            // "C:\x.log", outside "C:\logs\", so an empty path is returned. The unresolved
            // combined path is returned when the check passes.
            return fullPath.StartsWith(baseFull, StringComparison.Ordinal) ? combined : string.Empty;
        }

        [NonAction]
        private string GetTitle(string Type, string Name)
        {
            string title;
            switch (Type)
            {
                case "Main":
                    title = $"{Resources.Resource.JobsMenu_Log} - Tariscope";
                    break;
                case "Observer":
                    // Only the observer titles show Name, in parentheses after the service prefix;
                    // an unknown Type gives an empty title.
                    title = $"{Resources.Resource.JobsMenu_Log} - {Resources.Resource.TSObserverSvcNamePrefix} ({Name})";
                    break;
                case "RemoteObserver":
                    title = $"{Resources.Resource.JobsMenu_Log} - {Resources.Resource.TSObserverSvcNamePrefixRemote} ({Name})";
                    break;
                case "Reporter":
                    title = $"{Resources.Resource.JobsMenu_Log} - {Resources.Resource.Reports}";
                    break;
                case "Scheduler":
                    title = $"{Resources.Resource.JobsMenu_Log} - {Resources.Resource.SchedulerSvcDisplayName}";
                    break;
                case "Watchdog":
                    title = $"{Resources.Resource.JobsMenu_Log} - {Resources.Resource.WatchdogSvcName}";
                    break;
                case "Prediction":
                    title = $"{Resources.Resource.JobsMenu_Log} - {Resources.Resource.PredictionSvcName}";
                    break;
                case "Guardian":
                    title = $"{Resources.Resource.JobsMenu_Log} - {Resources.Resource.GuardianSvcName}";
                    break;
                case "HotelSystems":
                    title = $"{Resources.Resource.JobsMenu_Log} - {Resources.Resource.HotelSystem}";
                    break;
                default:
                    title = string.Empty;
                    break;
            }
            return title;
        }
    }
}
