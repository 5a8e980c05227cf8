/*
 * Keeps a per-session temporary folder of uploaded call-record files and passes it to
 * CallsTransferManager for processing. Index creates a randomly named folder under the system temp
 * path on the first visit and stores its path in the session. The file actions (listing, upload,
 * delete, start) read that path back from the session, so Index has to run first in a session.
 * Admin-only actions manage files, store a chosen device id in the session and start the transfer.
 * GetStatus is polled for progress and turns the manager's status and counters into localized
 * text.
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
using System.IO;
using System.Linq;

namespace QuataRo.Tariscope.WebAdministration.Conrollers
{
    [ServiceFilter(typeof(AccessMenuItems))]
    [TypeFilter(typeof(LicenseOverflowGlobal))]

    public class CallsTransferController : BaseManagementController
	{

		/// <summary>
		/// Session key for the temp folder path. ImportCallsController uses the identical string,
		/// so both pages share one folder per session.
		/// </summary>
		private const string TEMP_FOLDER_KEY = @"temp_folder_for_cdrs";
        /// <summary>
        /// Session key for the selected device id. It is also shared with ImportCallsController
        /// through the identical string.
        /// </summary>
        private const string SELECTED_DEVICE_KEY = @"selected_device_for_cdr_proc_calls";


        private readonly CallsTransferManager callsTransferManager;

		/// <summary>
		/// Set at the start of each action from the session. It is not carried from one request to
		/// another.
		/// </summary>
		private string Tempfolder;

		public CallsTransferController(CallsTransferManager callsTransferManager)
		{
			this.callsTransferManager = callsTransferManager;
		}

		[Route("TariscopeViews/CallsTransfer")]
		[HttpGet]
		public IActionResult Index()
		{
			Tempfolder = HttpContext.Session.GetStringV(TEMP_FOLDER_KEY);

			if (string.IsNullOrWhiteSpace(Tempfolder))
			{
				// A random file name serves as the folder name, giving each session its own
				// directory under the system temp path.
				Tempfolder = Path.Combine(Path.GetTempPath(), Path.GetFileName(Path.GetRandomFileName()));

				if (!Directory.Exists(Tempfolder)) // This requires an "using System.IO;"
				{
					Directory.CreateDirectory(Tempfolder);
				}

				// Storing the path lets later requests in this session reuse the folder instead of
				// creating a new one.
				HttpContext.Session.SetStringV(TEMP_FOLDER_KEY, Tempfolder);
			}

			return View();
		}

		[Route("TariscopeViews/CallsTransfer/Get")]
		[HttpGet]
		public IActionResult GetFiles()
		{
			Tempfolder = HttpContext.Session.GetStringV(TEMP_FOLDER_KEY);
			// The manager builds the file list from the folder contents, and the partial view
			// renders it.
			return PartialView("CDRFilesTable", callsTransferManager.GetCDRs(Tempfolder));
		}

		[Authorize(Roles = "admin")]
		[Route("TariscopeViews/CallsTransfer/Upload")]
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
					// Path.GetFileName drops any directory part of the client name, so "a/b/x.cdr"
					// is saved as "x.cdr" in the folder. FileMode.Create overwrites an existing
					// file of the same name.
					using (var fileStream = new FileStream(Path.Combine(Tempfolder, Path.GetFileName(file.FileName)), FileMode.Create))
					{
						await file.CopyToAsync(fileStream);
					}
				}

				return Json(new { success = true });
			}
			catch (Exception ex)
			{
				// Any exception becomes success=false with its message. Files written before the
				// failure stay in the folder.
				return Json(new { success = false, message = ex.Message ?? "" });
			}
		}

		[Authorize(Roles = "admin")]
		[Route("TariscopeViews/CallsTransfer/DeleteCDR")]
		[HttpPost]
		public IActionResult Delete(string filename)
		{
			Tempfolder = HttpContext.Session.GetStringV(TEMP_FOLDER_KEY);

			if (!string.IsNullOrEmpty(Tempfolder) && !string.IsNullOrEmpty(filename))
			{
				// GetFullPath resolves ".." segments. A rooted filename replaces the folder in
				// Path.Combine. Both cases are then caught by IsInFolder.
				string path = Path.GetFullPath(Path.Combine(Tempfolder, filename));
				if (IsInFolder(Tempfolder, path) && System.IO.File.Exists(path))
				{
					System.IO.File.Delete(path);
				}
			}

			// Reports success even when nothing matched and nothing was deleted.
			return Json(new { success = true });
		}

		private static bool IsInFolder(string folder, string path)
		{
			// Appending a separator keeps a sibling such as "/tmp/abc2" from matching the base
			// "/tmp/abc". The comparison ignores case.
			string baseFull = Path.GetFullPath(folder).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) + Path.DirectorySeparatorChar;
			return Path.GetFullPath(path).StartsWith(baseFull, StringComparison.OrdinalIgnoreCase);
		}

		[Authorize(Roles = "admin")]
		[Route("TariscopeViews/CallsTransfer/DeleteCDRAll")]
		[HttpPost]
		public IActionResult DeleteAll()
		{
			Tempfolder = HttpContext.Session.GetStringV(TEMP_FOLDER_KEY);

			// Only top-level files are removed. Subdirectories are left in place.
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
        [Route("TariscopeViews/CallsTransfer/SelectDevice")]
        [HttpGet]
        public IActionResult GetDevicesTable(string devices)
        {
            // Reads the device id stored by SetDevice and passes it to GetDevices together with
            // the device list.
            var selectedDeviceId = HttpContext.Session.GetInt(SELECTED_DEVICE_KEY);
            return PartialView("DevicesTable", callsTransferManager.GetDevices(selectedDeviceId));
        }

        [Authorize(Roles = "admin")]
        [Route("TariscopeViews/CallsTransfer/SetDevice/{id}")]
        [HttpPost]
        public IActionResult SetDevice(int id)
        {
            // Saved first so that a later GetDevicesTable call sees this choice.
            HttpContext.Session.SetInt(SELECTED_DEVICE_KEY, id);
            var obj = callsTransferManager.GetDeviceInfo(id);
            return Json(new { success = true, infoObj = obj });
        }

        [Authorize(Roles = "admin")]
        [Route("TariscopeViews/CallsTransfer/Start/{id}")]
        [HttpPost]
        public IActionResult Start(int id)
        {
            Tempfolder = HttpContext.Session.GetStringV(TEMP_FOLDER_KEY);
            LogHelper.WriteStatus(User, this, "Start calls transfer.");
            // The list is used here only for logging. The manager receives the folder itself in
            // Start.
            var tmpListCDR = callsTransferManager.GetCDRs(Tempfolder);
            foreach (var cdr in tmpListCDR)
            {
                LogHelper.WriteStatus(User, this, "Added file: '" + cdr.Name + "' to the processing pool.");
            }
            // The device id comes from the route, not from the session value saved by SetDevice.
            callsTransferManager.Start(id, Tempfolder);
            return Json(new { success = true });
        }

        [Route("TariscopeViews/CallsTransfer/GetStatus")]
		[HttpPost]
		public IActionResult GetStatus()
		{
            // Each poll that finds Completed set writes a log entry.
            if (callsTransferManager.Status.Completed)
            {
                LogHelper.WriteStatus(User, this, $"Calls transfer end, added rows: {callsTransferManager.AddedRecords}");
            }

            string statusText = $"{Resource.Files}: {callsTransferManager.Status.TotalFiles}, {Resource.Processed}: {callsTransferManager.Status.FilesProcessed}";
            string spendText = Resource.TimeSpend + ": " + callsTransferManager.Status.GetElapsed();
            string addedText = $"{Resource.RecAdded}: {callsTransferManager.AddedRecords}";
            string resultHTML = BuildTransferResultLine(callsTransferManager.Status, callsTransferManager.AddedRecords, callsTransferManager.ParseBlockErrors);
            // The status object is serialized separately, so the client receives it as a JSON
            // string under "status" inside the JSON response.
            return Json(new { success = true, status = JsonConvert.SerializeObject(callsTransferManager.Status), statusText, spendText, addedText, errorsNumber = callsTransferManager.ParseBlockErrors, resultInfo = resultHTML });
		}

		[NonAction]
		public string BuildTransferResultLine(CallsTransferStatusModel status, int added, int errors)
		{
			// Internal errors give a fixed text. Scripting and other error types append
			// status.Message.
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
				// For example, 3 of 5 files, 2 errors and 120 records yield "<FileProcessd>: 3/5.
				// <ProcErrors>: 2. <RecAdded>: 120." with localized labels.
				return $"{Resource.FileProcessd}: {status.FilesProcessed}/{status.TotalFiles}. {Resource.ProcErrors}: {errors}. {Resource.RecAdded}: {added}.";
			}
		}
	}
}
