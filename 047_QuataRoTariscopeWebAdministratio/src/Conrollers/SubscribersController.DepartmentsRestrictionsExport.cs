/*
 * Handles department editing, spending restrictions, display-preference cookies, subscriber export
 * and the staged file import. Department access works the same way in each place. Members of the
 * "admin" role pass outright. For anyone else, the user's AllowedDepartments JSON is read as a
 * Dictionary<int,bool> and expanded by AccountsSummaryManager.GetAllAllowedDepartments, and the ID
 * must be in the result. Restriction actions take an IsDepartment flag that decides whether the ID
 * is checked as a department or as a subscriber. Export records the produced file path in the
 * session for DownloadExport. The import actions keep their state in brokenDNsImportManager
 * between requests, so the client calls FromFile, LoadFile, GetPreData, SetMatch and SetDateFormat
 * in that order.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Threading.Tasks;
using Microsoft.AspNetCore.Http;
using Microsoft.AspNetCore.Identity;
using Microsoft.AspNetCore.Mvc;
using Newtonsoft.Json;
using QuataRo.Tariscope.WebAdministration.Database.Context;
using QuataRo.Tariscope.WebAdministration.Export;
using QuataRo.Tariscope.WebAdministration.Helpers;
using QuataRo.Tariscope.WebAdministration.Managers;
using QuataRo.Tariscope.WebAdministration.Managers.Base;
using QuataRo.Tariscope.WebAdministration.Managers.Managers;
using QuataRo.Tariscope.WebAdministration.Controllers.Base;
using QuataRo.Tariscope.WebAdministration.Resources;
using QuataRo.Tariscope.WebAdministration.Managers.Nodes;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Models;

namespace QuataRo.Tariscope.WebAdministration.Conrollers
{
    public partial class SubscribersController : BaseManagementController
    {
		/// <summary>
		/// Uses the same department check as CanManageDepartment but awaits the user calls. The
		/// allowed set is built only for non-admins, so departIDs is read only when isAdmin is
		/// false.
		/// </summary>
		[HttpPost, Route("Subscribers/GetDepartment/{ID:int}")]
		public async Task<IActionResult> GetDepartment(int ID)
		{
            var user = await userManager.GetUserAsync(User);
            var isAdmin = await userManager.IsInRoleAsync(user, "admin");
            var adUsersDepartments = !isAdmin ? JsonConvert.DeserializeObject<Dictionary<int, bool>>(user.AllowedDepartments ?? "") : null;
            var departIDs = isAdmin ? null : AccountsSummaryManager.GetAllAllowedDepartments(adUsersDepartments);
            if(isAdmin || departIDs.Contains(ID))
            {
                var department = subscribersManager.GetDepartment(ID);
                return Json(new { success = true, name = department.Name, description = department.Description, address = department.Address });
            }
            else
            {
                return StatusCode(403);
            }
		}

		/// <summary>
		/// Session key holding the path of the last export file; DownloadExport serves only a path
		/// equal to this value.
		/// </summary>
		private const string SUBSCRIBERS_EXPORT_FILE_KEY = "SubscribersExportFile";

		/// <summary>
		/// Blocks on the async user calls with GetAwaiter().GetResult() so that synchronous actions
		/// can use the check inside a boolean expression. Admins return true before
		/// AllowedDepartments is read. Anyone else passes only if the ID is among the departments
		/// that GetAllAllowedDepartments derives from their stored dictionary.
		/// </summary>
		private bool CanManageDepartment(int ID)
		{
			var user = userManager.GetUserAsync(User).GetAwaiter().GetResult();
			var isAdmin = userManager.IsInRoleAsync(user, "admin").GetAwaiter().GetResult();
			if (isAdmin) return true;
			var adUsersDepartments = JsonConvert.DeserializeObject<Dictionary<int, bool>>(user.AllowedDepartments ?? "");
			return AccountsSummaryManager.GetAllAllowedDepartments(adUsersDepartments).Contains(ID);
		}

		/// <summary>
		/// Saves a department's name, description and address after the permission check; the log
		/// entry is written only on success.
		/// </summary>
		[HttpPost, Route("Subscribers/SaveDepartment/{ID:int}")]
		public IActionResult SaveDepartment(int ID, string Name, string Description, string Address)
		{
			if (!CanManageDepartment(ID)) return StatusCode(403);
			var success = subscribersManager.SaveDepartment(ID, Name, Description, Address);

			if (success)
			{
				LogHelper.WriteStatus(User, this, $"Department (id: {ID}) was editing.");
			}

			return Json(new { success });
		}

		/// <summary>
		/// Returns the head IDs of a department after the inline access check, or 403 when the
		/// department is not allowed.
		/// </summary>
		[HttpPost, Route("Subscribers/GetDepartmentHeads/{ID:int}")]
		public async Task<IActionResult> GetDepartmentHeads(int ID, string Name, string Description, string Address)
		{
            var user = await userManager.GetUserAsync(User);
            var isAdmin = await userManager.IsInRoleAsync(user, "admin");
            var adUsersDepartments = !isAdmin ? JsonConvert.DeserializeObject<Dictionary<int, bool>>(user.AllowedDepartments ?? "") : null;
            var departIDs = isAdmin ? null : AccountsSummaryManager.GetAllAllowedDepartments(adUsersDepartments);
            if(isAdmin || departIDs.Contains(ID))
			{
                return Json(new { success = true, ids = subscribersManager.GetDepartmentHeads(ID) });
            }
            else
            {
                return StatusCode(403);
            }
		}

		/// <summary>
		/// Passes the raw IDs string straight to SaveDepartmentHeads, which parses and stores it.
		/// </summary>
		[HttpPost, Route("Subscribers/SaveDepartmentHeads/{ID:int}")]
		public IActionResult SaveDepartmentHeads(int ID, string IDs)
		{
			if (!CanManageDepartment(ID)) return StatusCode(403);
			var success = subscribersManager.SaveDepartmentHeads(ID, IDs);

			if (success)
			{
				LogHelper.WriteStatus(User, this, $"Department heads (id: {ID}) was updating.");
			}

			return Json(new { success });
		}

		/// <summary>
		/// Renders the restrictions table for either a department or a subscriber, as IsDepartment
		/// decides. The category list, captioned with Resource.AllCategories, is supplied through
		/// ViewBag.
		/// </summary>
		[Route("Subscribers/LoadRestrictionsTable/{ID:int}"), HttpGet]
		public IActionResult LoadRestrictionsTable(int ID, bool IsDepartment)
		{
			ViewBag.Categories = subscribersManager.GetCategories(Resource.AllCategories);
			return PartialView("~/Views/Subscribers/Tables/RestrictionsTable.cshtml", subscribersManager.GetCredits(ID, IsDepartment));
		}

		[HttpPost, Route("Subscribers/AddRestriction/{ID:int}/{Type:int}/{CategoryID:int}/{Credit:decimal}")]
		public IActionResult AddRestriction(int ID, int Type, int CategoryID, decimal Credit, bool IsDepartment, string RestrctionClass)
		{
			// The permission check follows the target kind: CanManageDepartment for departments,
			// CanManageAbonents for subscribers.
			if (!(IsDepartment ? CanManageDepartment(ID) : CanManageAbonents(new[] { ID }))) return StatusCode(403);
			var success = subscribersManager.AddCredit(ID, IsDepartment, CategoryID, Credit, Type, RestrctionClass);

			if (success)
			{
				LogHelper.WriteStatus(User, this, $"Added a rectriction for {(IsDepartment ? "department" : "abonent")} (id: {ID})");
			}

			return Json(new { success });
		}

		/// <summary>
		/// Clears the debit of a department or subscriber after the matching permission check. The
		/// log entry and the success response are unconditional.
		/// </summary>
		[HttpPost, Route("Subscribers/ClearDebit/{ID:int}")]
		public IActionResult ClearDebit(int ID, bool IsDepartment)
		{
			if (!(IsDepartment ? CanManageDepartment(ID) : CanManageAbonents(new[] { ID }))) return StatusCode(403);
			subscribersManager.ManualClearDebit(ID, IsDepartment);
			LogHelper.WriteStatus(User, this, $"Cleared debit for {(IsDepartment ? "department" : "abonent")} (id: {ID})");

			return Json(new { success = true });
		}

		[HttpPost, Route("Subscribers/SwitchRestrictStatus/{ID:int}")]
		public IActionResult SwitchRestrictStatus(int ID, bool IsDepartment)
		{
			if (!(IsDepartment ? CanManageDepartment(ID) : CanManageAbonents(new[] { ID }))) return StatusCode(403);
            // The session node is passed along because SwitchRestrictStatus takes the node as an
            // argument.
            subscribersManager.SwitchRestrictStatus(ID, HttpContext.Session.GetInt(NODE_ID_KEY), IsDepartment);
			LogHelper.WriteStatus(User, this, $"Restricted status was switching for {(IsDepartment ? "department" : "abonent")} (id: {ID})");

			return Json(new { success = true });
		}

		/// <summary>
		/// Deletes one restriction row for the kind given by IsDepartment; logs and reports success
		/// unconditionally.
		/// </summary>
		[HttpPost, Route("Subscribers/DeleteCredit/{ID:int}")]
		public IActionResult DeleteCredit(int ID, bool IsDepartment)
		{
			subscribersManager.DeleteCredit(ID, IsDepartment);
			LogHelper.WriteStatus(User, this, $"Credit (id: {ID}) was deleting.");

			return Json(new { success = true });
		}

		/// <summary>
		/// Returns one restriction with its status as text and computed statistics. A null
		/// CategoryID reaches GetCreditStats as 0 through GetValueOrDefault.
		/// </summary>
		[HttpPost, Route("Subscribers/GetCredit/{ID:int}")]
		public IActionResult GetCredit(int ID, bool IsDepartment)
		{
			var credit = subscribersManager.GetCredit(ID, IsDepartment);
			return Json(new { success = true, model = credit, status = credit.RestrictStatus.ToString(), stats = subscribersManager.GetCreditStats(ID, credit.AbonentID, credit.CategoryID.GetValueOrDefault(), credit.Credit, IsDepartment) });
		}

		/// <summary>
		/// Changes the credit amount and class of an existing restriction row, identified by RowID;
		/// the log entry is written only on success.
		/// </summary>
		[Route("Subscribers/EditRestriction/{RowID:int}/{Credit:decimal}"), HttpPost]
		public IActionResult EditRestriction(int RowID, decimal Credit, bool IsDepartment, string RestrctionClass)
		{
			var success = subscribersManager.EditCredit(RowID, IsDepartment, Credit, RestrctionClass);

			if (success)
			{
				LogHelper.WriteStatus(User, this, $"Rectriction (id: {RowID}) was editing.");
			}

			return Json(new { success });
		}

		/// <summary>
		/// Reads the display-source cookie and returns "1" when it is absent. Export reads the same
		/// cookie with the same default.
		/// </summary>
		[HttpPost, Route("Subscribers/WhomDisplay")]
		public IActionResult WhomDisplay()
		{
			string value = subscribersManager.ReadCookie(Request, Response, DISPLAY_SOURCE_KEY, "1");
			return Json(new { success = true, value });
		}

		[HttpPost, Route("Subscribers/SaveWhomDisplay/{Source:int}")]
		public IActionResult SaveWhomDisplay(int Source)
		{
			// Stores the chosen display source in the cookie as its decimal text.
			subscribersManager.WriteCookie(Response, DISPLAY_SOURCE_KEY, $"{Source}");
			return Json(new { success = true });
		}

		/// <summary>
		/// Reads the display-type cookie with "0" as the default. Export treats only "2" as true.
		/// </summary>
		[HttpPost, Route("Subscribers/HowDisplay")]
		public IActionResult HowDisplay()
		{
			string value = subscribersManager.ReadCookie(Request, Response, DISPLAY_TYPE_KEY, "0");
			return Json(new { success = true, value });
		}

		[HttpPost, Route("Subscribers/SaveHowDisplay/{Source:int}")]
		public IActionResult SaveHowDisplay(int Source)
		{
			subscribersManager.WriteCookie(Response, DISPLAY_TYPE_KEY, $"{Source}");
			return Json(new { success = true });
		}

        /// <summary>
        /// Builds the export from the same view the user sees. The data comes from cookie-backed
        /// settings, the session node, the search text and the user's department rights, and the
        /// table is placed in ForExport before Save runs. The type picks the format: "csv" appends
        /// ".txt" to the temp path, and any unrecognised type such as "doc" falls through to Excel.
        /// The success flag comes from ExportSuccess, read after Save completes. Any exception is
        /// returned with its message and stack trace.
        /// </summary>
        [HttpPost]
        public async Task<IActionResult> Export(string type, string search)
        {
            try
            {
                var user = await userManager.GetUserAsync(User);
                var isAdmin = await userManager.IsInRoleAsync(user, "admin");
                var adUsersDepartments = !isAdmin ? JsonConvert.DeserializeObject<Dictionary<int, bool>>(user.AllowedDepartments ?? "") : null;

                subscribersManager.ReadCookies(Request, Response);
                var NodeID = HttpContext.Session.GetInt(NODE_ID_KEY);
                var DisplaySource = int.Parse(subscribersManager.ReadCookie(Request, Response, DISPLAY_SOURCE_KEY, "1"));
                // Only the cookie value "2" sets DisplayType to true; "0", "1" or anything else
                // gives false.
                var DisplayType = subscribersManager.ReadCookie(Request, Response, DISPLAY_TYPE_KEY, "0") == "2" ? true : false;
                
                subscribersManager.ForExport = subscribersManager.LoadTable(NodeID, DisplaySource, DisplayType, search, isAdmin, adUsersDepartments);
                LocalizationForExport();
                
                TariscopeExportFileManager exportfileManager = new TariscopeExportFileManager();
                // The handler is attached before Save so that any result Save raises through
                // ExportResult reaches ManagerExportResult.
                exportfileManager.ExportResult += ManagerExportResult;
                string ExportFilePath = TempPathManager.GetTempFileName(type);
                switch (type)
                {
                    case "html":
                        subscribersManager.Format = ExportTo.Html;
                        break;
                    case "csv":
                        ExportFilePath += ".txt";
                        subscribersManager.Format = ExportTo.Csv;
                        break;
                    case "pdf":
                        subscribersManager.Format = ExportTo.Pdf;
                        break;
                    case "xlsx":
                    default:
                        subscribersManager.Format = ExportTo.Excel;
                        break;
                }
                await exportfileManager.Save(subscribersManager.Format, subscribersManager, ExportFilePath);
                LogHelper.WriteStatus(User, this, "Export subscribers to " + type + ".");

                // The path is stored in the session so that DownloadExport later accepts only this
                // file for this session.
                HttpContext.Session.SetString(SUBSCRIBERS_EXPORT_FILE_KEY, ExportFilePath);
                return Json(new { success = ExportSuccess, file = ExportFilePath });
            }
            catch (Exception ex)
            {
                return Json(new { success = false, excMessage = ex.Message, excStackTrace = ex.StackTrace });
            }
        }

        /// <summary>
        /// Serves the export only when the requested path matches the session value. The bytes are
        /// read and the file is then deleted, so each export file is downloaded once. The download
        /// name joins the time components without zero padding, so month 3 and day 5 become "35". A
        /// mismatched or empty path returns null.
        /// </summary>
        [HttpGet]
        public FileResult DownloadExport(string file, string type)
        {
            if (!String.IsNullOrWhiteSpace(file) && file == HttpContext.Session.GetString(SUBSCRIBERS_EXPORT_FILE_KEY))
            {
                byte[] fileBytes = System.IO.File.ReadAllBytes(file);

                if (System.IO.File.Exists(file))
                {
                    System.IO.File.Delete(file);
                }

                return File(fileBytes, "application/octet-stream", $"Export_subscribers_{DateTime.Now.Year}{DateTime.Now.Month}{DateTime.Now.Day}{DateTime.Now.Hour}{DateTime.Now.Minute}{DateTime.Now.Second}.{type}");
            }

            return null;
        }

		/// <summary>
		/// Starts the import: builds the column match list on the import manager and puts the PBX
		/// node list into ViewBag for the import view.
		/// </summary>
		[Route("Subscribers/File"), HttpGet]
		public IActionResult FromFile()
		{			
			this.brokenDNsImportManager.BuildMatchList();
			var PBXNnode = new PBXnodes();
			var pBXNnodeList = new List<PBXnodes>();
			pBXNnodeList = PBXNnode.GetPBXNodeList();
			ViewBag.PBXNodes = pBXNnodeList;
			return View();
		}

		/// <summary>
		/// Sets the file type, saves the first uploaded file through SaveFileToTemp and returns the
		/// table names read from it. Success is true only when at least one table was found.
		/// </summary>
		[Route("Subscribers/LoadFile"), HttpPost]
		public async Task<IActionResult> LoadFile(string type, string table)
		{
			this.brokenDNsImportManager.SetFileType(type);
			var file = Request.Form.Files[0];
			if (file == null)
			{
				return Json(new { success = false });
			}

			var TablesInFile = this.brokenDNsImportManager.GetTablesName(await SaveFileToTemp(file));
			return Json(new
			{
				success = TablesInFile.Count > 0,
				tablesName = TablesInFile,
			});
		}

		/// <summary>
		/// Preloads the chosen table and attempts automatic column detection. Success depends on
		/// the first cell of the preview array being non-null. The preview is serialised to a JSON
		/// string and nested inside the JSON response.
		/// </summary>
		[Route("Subscribers/GetPreData"), HttpPost]
		public IActionResult GetPreData(string table)
		{
			var preData = brokenDNsImportManager.PreloadFile(table);
			var detectedMatch = brokenDNsImportManager.TryDetectColumns();
			return Json(new
			{
				success = preData[0, 0] != null,
				preData = JsonConvert.SerializeObject(preData),
				tryDetect = detectedMatch,
			});
		}

		/// <summary>
		/// Applies the client's column matches and returns the first date found in the file, or
		/// Resource.DicEmptyValue when that is blank, so the user can choose a date format.
		/// </summary>
		[Route("Subscribers/SetMatch"), HttpPost]
		public IActionResult SetMatch(string Matches)
		{
			var result = brokenDNsImportManager.SetMatches(Matches);
			var firstDate = brokenDNsImportManager.GetFirstDateFromFile();
			return Json(new
			{
				success = result,
				first = string.IsNullOrWhiteSpace(firstDate) ? Resource.DicEmptyValue : firstDate,
			});
		}

		/// <summary>
		/// Stores the date format on the import manager, where later import steps read it from the
		/// shared instance.
		/// </summary>
		[Route("Subscribers/SetDateFormat"), HttpPost]
		public IActionResult SetDateFormat(string DateFormat)
		{
			this.brokenDNsImportManager.DateFormat = DateFormat;
			var PBXNnode = new PBXnodes();
			var pBXNnodeList = new List<PBXnodes>();
			pBXNnodeList = PBXNnode.GetPBXNodeList();
			ViewBag.PBXNodes = pBXNnodeList;
			return Json(new
			{
				success = true,
			});
		}
	}
}
