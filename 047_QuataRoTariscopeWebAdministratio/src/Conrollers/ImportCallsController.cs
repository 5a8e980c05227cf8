/*
 * Runs a script-driven import of call files from a per-session temporary folder through
 * ImportCallsManager. Index creates a random folder under the system temp path and saves its path
 * in the session, and the file actions read it back from there. GetFilename lists the files in a
 * relative "Scripts" directory so the client can pick one. Start passes the chosen script name,
 * the device id and the folder to the manager. GetStatus is then polled for progress, counters and
 * a localized result line.
 */
using QuataRo.Tariscope.WebAdministration.Filters;
using Microsoft.AspNetCore.Authorization;
using Microsoft.AspNetCore.Http;
using Microsoft.AspNetCore.Mvc;
using Newtonsoft.Json;
using QuataRo.Tariscope.WebAdministration.Controllers.Base;
using QuataRo.Tariscope.WebAdministration.Helpers;
using QuataRo.Tariscope.WebAdministration.Managers;
using QuataRo.Tariscope.WebAdministration.Models;
using QuataRo.Tariscope.WebAdministration.Resources;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace QuataRo.Tariscope.WebAdministration.Conrollers
{
    [ServiceFilter(typeof(AccessMenuItems))]
    [TypeFilter(typeof(LicenseOverflowGlobal))]

    public class ImportCallsController : BaseManagementController
	{

		/// <summary>
		/// Same string as the key in CallsTransferController, so both pages work on one shared
		/// folder in a session.
		/// </summary>
		private const string TEMP_FOLDER_KEY = @"temp_folder_for_cdrs";
        /// <summary>
        /// Also identical to CallsTransferController's key, so a device chosen on either page is
        /// seen by both.
        /// </summary>
        private const string SELECTED_DEVICE_KEY = @"selected_device_for_cdr_proc_calls";


        private readonly ImportCallsManager importCallsManager;

		/// <summary>
		/// Reassigned from the session at the start of each action that uses it.
		/// </summary>
		private string Tempfolder;

		public ImportCallsController(ImportCallsManager importCallsManager)
		{
			this.importCallsManager = importCallsManager;
		}

		[Route("TariscopeViews/ImportCalls")]
		[HttpGet]
		public IActionResult Index()
		{
			Tempfolder = HttpContext.Session.GetStringV(TEMP_FOLDER_KEY);

			if (string.IsNullOrWhiteSpace(Tempfolder))
			{
				// The random file name becomes a directory name, which separates one session's
				// uploads from another's.
				Tempfolder = Path.Combine(Path.GetTempPath(), Path.GetFileName(Path.GetRandomFileName()));

				if (!Directory.Exists(Tempfolder)) // This requires an "using System.IO;"
				{
					Directory.CreateDirectory(Tempfolder);
				}

				// Later requests find this path in the session and skip creating a folder.
				HttpContext.Session.SetStringV(TEMP_FOLDER_KEY, Tempfolder);
			}

			return View();
		}

		[Route("TariscopeViews/ImportCalls/Get")]
		[HttpGet]
		public IActionResult GetFiles()
		{
			Tempfolder = HttpContext.Session.GetStringV(TEMP_FOLDER_KEY);
			// The manager reads the folder contents, and the result is rendered by the
			// "ImportFilesTable" partial view.
			return PartialView("ImportFilesTable", importCallsManager.GetFiles(Tempfolder));
		}

		[Authorize(Roles = "admin")]
		[Route("TariscopeViews/ImportCalls/Upload")]
		[HttpPost]
		[RequestFormSizeLimit(valueCountLimit: 5000)]
		[RequestSizeLimit(100000000000000000)]
		public async System.Threading.Tasks.Task<IActionResult> Upload()
		{
			Tempfolder = HttpContext.Session.GetStringV(TEMP_FOLDER_KEY);
			try
			{
				foreach (IFormFile file in Request.Form.Files)
				{
					// Only the last segment of the uploaded name is kept, so every file lands
					// directly in the folder. A repeated name replaces the earlier file.
					using (var fileStream = new FileStream(Path.Combine(Tempfolder, Path.GetFileName(file.FileName)), FileMode.Create))
					{
						await file.CopyToAsync(fileStream);
					}
				}

				return Json(new { success = true });
			}
			catch (Exception ex)
			{
				// Errors are returned as JSON instead of an error status. Files already copied are
				// not removed.
				return Json(new { success = false, message = ex.Message ?? "" });
			}
		}

		[Authorize(Roles = "admin")]
		[Route("TariscopeViews/ImportCalls/DeleteCDR")]
		[HttpPost]
		public IActionResult Delete(string filename)
		{
			Tempfolder = HttpContext.Session.GetStringV(TEMP_FOLDER_KEY);

			if (!string.IsNullOrEmpty(Tempfolder) && !string.IsNullOrEmpty(filename))
			{
				// The combined path is normalized before checking, so inputs like "..\\other" or
				// an absolute path resolve outside the folder and fail IsInFolder.
				string path = Path.GetFullPath(Path.Combine(Tempfolder, filename));
				if (IsInFolder(Tempfolder, path) && System.IO.File.Exists(path))
				{
					System.IO.File.Delete(path);
				}
			}

			// Success is returned whether or not a file was deleted.
			return Json(new { success = true });
		}

		private static bool IsInFolder(string folder, string path)
		{
			// Normalizes the base to end in exactly one separator, so "C:\\t\\abc" and
			// "C:\\t\\abc\\" both become "C:\\t\\abc\\". A prefix match then covers only paths
			// inside it, case-insensitively.
			string baseFull = Path.GetFullPath(folder).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) + Path.DirectorySeparatorChar;
			return Path.GetFullPath(path).StartsWith(baseFull, StringComparison.OrdinalIgnoreCase);
		}

		[Authorize(Roles = "admin")]
		[Route("TariscopeViews/ImportCalls/DeleteCDRAll")]
		[HttpPost]
		public IActionResult DeleteAll()
		{
			Tempfolder = HttpContext.Session.GetStringV(TEMP_FOLDER_KEY);

			// Removes only the files directly in the folder. Nested directories are not touched.
			Directory.GetFiles(Tempfolder).ToList().ForEach(x =>
			{
				if (System.IO.File.Exists(x))
				{
					System.IO.File.Delete(x);
				}
			});

			return Json(new { success = true });
		}

        [Authorize(Roles = "admin")]
        [Route("TariscopeViews/ImportCalls/GetFilename")]
        [HttpPost]
        [Produces("application/json")]
        public IActionResult GetFilename()
        {
            List<string> files = new List<string>();
            // A relative path resolves against the process working directory, not the session
            // folder.
            foreach (string fileName in Directory.GetFiles("Scripts"))
            {
                FileInfo fi = new FileInfo(fileName);
                // Only the bare file name is returned. Start later receives one of these names as
                // selectedScriptFile.
                files.Add(Path.GetFileName(fi.FullName));
                
            }
            return Json(new { fileNames = files, success = true });

        }

        [Authorize(Roles = "admin")]
        [Route("TariscopeViews/ImportCalls/SelectDevice")]
        [HttpGet]
        public IActionResult GetDevicesTable(string devices)
        {
            // The device id saved by SetDevice is handed to GetDevices along with building the
            // table.
            var selectedDeviceId = HttpContext.Session.GetInt(SELECTED_DEVICE_KEY);
            return PartialView("DevicesTable", importCallsManager.GetDevices(selectedDeviceId));
        }

        [Authorize(Roles = "admin")]
        [Route("TariscopeViews/ImportCalls/SetDevice/{id}")]
        [HttpPost]
        public IActionResult SetDevice(int id)
        {
            // Stored before the lookup so the devices table reflects the new choice on its next
            // load.
            HttpContext.Session.SetInt(SELECTED_DEVICE_KEY, id);
            var obj = importCallsManager.GetDeviceInfo(id);
            return Json(new { success = true, infoObj = obj });
        }

        [Authorize(Roles = "admin")]
        [Route("TariscopeViews/ImportCalls/Start/{id}")]
        [HttpPost]
        public IActionResult Start(int id, string selectedScriptFile)
        {
            Tempfolder = HttpContext.Session.GetStringV(TEMP_FOLDER_KEY);
            LogHelper.WriteStatus(User, this, "Start import calls and services.");
            // Unlike CallsTransferController, the file names are not logged here. The script name
            // and folder go straight to the manager.
            importCallsManager.Start(id, selectedScriptFile, Tempfolder);
            return Json(new { success = true });
        }
        
        [Route("TariscopeViews/ImportCalls/GetStatus")]
		[HttpPost]
		public IActionResult GetStatus()
		{
            // Logged on each poll where Completed is true.
            if (importCallsManager.Status.Completed)
            {
                LogHelper.WriteStatus(User, this, $"Import calls and services completed. Added rows: {importCallsManager.AddedRecords}");
            }

            string statusText = $"{Resource.Files}: {importCallsManager.Status.TotalFiles}, {Resource.Processed}: {importCallsManager.Status.FilesProcessed}";
            string spendText = Resource.TimeSpend + ": " + importCallsManager.Status.GetElapsed();
            string addedText = $"{Resource.RecAdded}: {importCallsManager.AddedRecords}";
            string resultHTML = BuildTransferResultLine(importCallsManager.Status, importCallsManager.AddedRecords, importCallsManager.ParseBlockErrors);
            // The status is returned as a JSON string under "statusjson", not "status" as in
            // CallsTransferController.
            return Json(new { success = true, statusjson = JsonConvert.SerializeObject(importCallsManager.Status), statusText, spendText, addedText, errorsNumber = importCallsManager.ParseBlockErrors, resultInfo = resultHTML });
		}

		[NonAction]
		public string BuildTransferResultLine(CallsTransferStatusModel status, int added, int errors)
		{
			// Only the Internal error type omits status.Message from the text.
			if (status.HasError)
			{
				switch (status.ErrorType)
				{
					case (short)CallsTransferStatusModel.ErrorTypes.Internal:
						return Resource.TrasferErrorType1;
					case (short)CallsTransferStatusModel.ErrorTypes.Scripting:
						return Resource.TrasferErrorType2 + " " + Resource.Message + ": " + status.Message;
					default:
						return Resource.TrasferErrorType3 + " " + Resource.Message + ": " + status.Message;
				}
			}
			else
			{
				// Shows only the total file count, not processed/total. For example, 5 files, 1
				// error and 40 records give "<FileProcessd> : 5. <ProcErrors>: 1. <RecAdded>:
				// 40.".
				return $"{Resource.FileProcessd} : {status.TotalFiles}. {Resource.ProcErrors}: {errors}. {Resource.RecAdded}: {added}.";
			}
		}
	}
}
