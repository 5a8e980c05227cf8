/*
 * Serves the last-CDR page for an observer profile: it shows the view, lets the user download the
 * whole last CDR file, and returns its lines in steps through POST. A read position kept in the
 * session links the calls. Opening the page resets it to zero, and each ReadCDR resumes from it
 * and stores the new value. The file path is worked out again on each call from the profile name
 * and that observer's configuration.
 */
using Microsoft.AspNetCore.Authorization;
using Microsoft.AspNetCore.Mvc;
using QuataRo.Tariscope.WebAdministration.Controllers.Base;
using QuataRo.Tariscope.WebAdministration.Filters;
using QuataRo.Tariscope.WebAdministration.Helpers;
using QuataRo.Tariscope.WebAdministration.Managers;
using QuataRo.Tariscope.WebAdministration.Observer.Managers;
using System;
using System.Collections.Generic;
using System.IO;
using static QuataRo.Tariscope.WebAdministration.Helpers.LogHelper;
using static QuataRo.Tariscope.WebAdministration.Helpers.SessionExtensions;

namespace QuataRo.Tariscope.WebAdministration.Controllers
{
    [ServiceFilter(typeof(AccessMenuItems))]
    [TypeFilter(typeof(LicenseOverflowGlobal))]
    [Authorize(Policy = "adminandobservers")]
    public class ObserversLastCdrController : BaseManagementController
    {
        /// <summary>
        /// Uses one key whatever the profile, so a session holds a single read position shared by
        /// all profiles.
        /// </summary>
        private const string CDR_LAST_POS_KEY = "ObserverLastCdrPosition";
        private readonly LogReaderManager logReaderManager;
        private readonly ObserverLastCdrManager observerLastCdrManager;
        private readonly ObserverManager observerManager;

        public ObserversLastCdrController(
            LogReaderManager logReaderManager,
            ObserverLastCdrManager observerLastCdrManager,
            ObserverManager observerManager)
        {
            this.logReaderManager = logReaderManager;
            this.observerLastCdrManager = observerLastCdrManager;
            this.observerManager = observerManager;
        }

        [Route("Observers/LastCDR/{ProfileName}")]
        public IActionResult LastCDR(string ProfileName)
        {
            // Resetting here makes the next ReadCDR start from the beginning of the file.
            HttpContext.Session.SetLong(CDR_LAST_POS_KEY, 0);
            ViewBag.Name = ProfileName;
            return View("LastCDR");
        }

        [Route("Observers/DownloadCDR/{ProfileName}")]
        [HttpGet]
        public FileResult DownloadCDR(string ProfileName)
        {
            try
            {
                var observerConfiguration = observerManager.GetConfiguration(ProfileName);
                var filePath = observerLastCdrManager.GetLastCDRPath(ProfileName, observerConfiguration);
                if (!string.IsNullOrWhiteSpace(filePath))
                {
                    var fileBytes = System.IO.File.ReadAllBytes(filePath);
                    LogHelper.WriteStatus(User, this, $"Download last cdr for {ProfileName} observer.");

                    return File(fileBytes, "application/octet-stream", Path.GetFileName(filePath));
                }
                else
                {
                    return null;
                }
            }
            catch (Exception ex)
            {
                Logger.Exception(ex);
                // Any failure still answers with a download: a one-byte file named empty.cdr.
                return File(new byte[1], "application/octet-stream", "empty.cdr");
            }
        }

        [Route("Observers/ReadCDR/{ProfileName}")]
        [HttpPost]
        public IActionResult ReadCDR(string ProfileName, bool Append = false)
        {
            // The reader's file must be set before ReadLogLines, because the shared manager reads
            // from LogFile.
            logReaderManager.LogFile = observerLastCdrManager.GetLastCDRPath(ProfileName, observerManager.GetConfiguration(ProfileName));
            long position = HttpContext.Session.GetLong(CDR_LAST_POS_KEY);
            // The position goes in by ref and comes back moved past the lines read, so storing it
            // lets the next request continue from there.
            List<string> lines = logReaderManager.ReadLogLines(ref position, Append);
            HttpContext.Session.SetLong(CDR_LAST_POS_KEY, position);
            return Json(new
            {
                status = true,
                lines
            });
        }
    }
}
