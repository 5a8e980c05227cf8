/*
 * An MVC controller for day-type records that belong to the provider given by the route ID. Index
 * sets localized labels and a provider caption. The page then gets the filtered, sorted table from
 * Search, which takes its sort state from cookies that SetSort writes. Admin-only Delete and Edit
 * change records and log each success, and GetDayType returns one record as JSON. Export writes a
 * file to a temp path and keeps that path in the session; DownloadExport serves the file only when
 * the requested path matches the session value and lies in the temp folder, then deletes it.
 */
using System;
using System.IO;
using System.Threading.Tasks;
using Microsoft.AspNetCore.Authorization;
using Microsoft.AspNetCore.Http;
using Microsoft.AspNetCore.Mvc;
using QuataRo.Shared.Export;
using QuataRo.Tariscope.WebAdministration.Controllers.Base;
using QuataRo.Tariscope.WebAdministration.Export;
using QuataRo.Tariscope.WebAdministration.Helpers;
using QuataRo.Tariscope.WebAdministration.Managers;
using QuataRo.Tariscope.WebAdministration.Managers.Managers;
using QuataRo.Tariscope.WebAdministration.Models;
using QuataRo.Tariscope.WebAdministration.Resources;

namespace QuataRo.Tariscope.WebAdministration.Conrollers
{
    public class DayTypesController : BaseManagementController
    {
        private readonly DayTypesManager dayTypesManager;
        private readonly ProvidersManager providersManager;
        /// <summary>
        /// Set by the ExportResult handler while Save runs; Export returns this value as its
        /// success flag.
        /// </summary>
        private bool ExportSuccess = false;
        /// <summary>
        /// Session key that links an Export call to the DownloadExport call after it; the session
        /// holds one path, so a new export replaces the previous path.
        /// </summary>
        private const string EXPORT_FILE_KEY = "TariscopeDayTypesExportFile";

        public DayTypesController(DayTypesManager dayTypesManager, ProvidersManager providersManager)
        {
            this.dayTypesManager = dayTypesManager;
            this.providersManager = providersManager;
        }

        [Route("ProvidesAndRates/DayTypes/{ID:int}")]
        [HttpGet]
        public IActionResult Index(int ID)
        {
            // The label table is static, reached through the type name, so slots 1 to 4 are shared
            // state and are refilled with current-culture strings on each Index request.
            DayTypesManager.DayTypeStr[1] = Resource.DayTypeWorkday;
            DayTypesManager.DayTypeStr[2] = Resource.DayTypeSaturday;
            DayTypesManager.DayTypeStr[3] = Resource.DayTypeSunday;
            DayTypesManager.DayTypeStr[4] = Resource.DayTypeHoliday;

            ViewBag.ID = ID;
            // The caption is the provider name, a comma and space, then the outgoing or incoming
            // label, chosen by IsOutgoing.
            ViewBag.ProviderName = providersManager.GetProviderName(ID) + ", " +
                (providersManager.IsOutgoing(ID) ? Resource.OutgoingDirection : Resource.IncomingDirection);

            return View();
        }

        [Route("ProvidesAndRates/DayTypes/Search/{ID:int}/{Year:int}")]
        [HttpGet]
        public IActionResult Search(int ID, int Year, string Search)
        {
            // Cookies must be read before SortColumnName and IsAsc, or the view would get sort
            // state that does not match the cookies.
            dayTypesManager.ReadCookies(Request, Response);
            ViewBag.SortColName = dayTypesManager.SortColumnName;
            ViewBag.SortDir = dayTypesManager.IsAsc;
            // Records for provider ID and Year are loaded, filtered by the Search text, then
            // sorted by the cookie-derived column and direction.
            return PartialView("DayTypesTable", dayTypesManager.Sort(dayTypesManager.Search(dayTypesManager.Load(ID, Year), Search)));
        }

        [HttpPost]
        public IActionResult SetSort(string colName)
        {
            // Loads the stored sort state before SetSort writes the new one to the response.
            dayTypesManager.ReadCookies(Request, Response);
            dayTypesManager.SetSort(Response, colName);
            return Json(new { Success = true });
        }

        [Authorize(Roles = "admin")]
        [Route("ProvidesAndRates/DayTypes/Delete/{ID:int}")]
        [HttpPost]
        public IActionResult Delete(int ID)
        {
            // ID 0 means a record not yet saved, as Edit shows, so it is refused without calling
            // the manager.
            if (ID == 0)
            {
                LogHelper.WriteStatus(User, this, "Cannot remove Day Type.");
                return Json( new { Success = false } );
            }

            // Only a successful delete is logged; a failure returns Success false and writes no
            // log.
            bool successfully = dayTypesManager.Delete(ID);

            if (successfully)
            {
                LogHelper.WriteStatus(User, this, string.Format("Day Type (id: {0}) removed.", ID));
            }

            return Json(new { Success = successfully });
        }

        [Authorize(Roles = "admin")]
        [Route("ProvidesAndRates/DayTypes/Edit")]
        [HttpPost]
        public IActionResult Edit()
        {
            // ProviderID is used only when ID is 0 and a new record is added.
            int providerId = int.Parse(Request.Form["ProviderID"][0]);
            FullDayTypeModel item;

            try
            {
                var req = Request.Form;
                // Each field takes the first value of its form key; a value that int.Parse or
                // bool.Parse rejects goes to the catch, so Every must read "true" or "false".
                item = new FullDayTypeModel()
                {
                    ID = int.Parse(Request.Form["ID"][0]),
                    DayType = int.Parse(Request.Form["DayType"][0]),
                    Description = Request.Form["Description"][0],
                    DayStr = Request.Form["DayStr"][0],
                    EveryYear = bool.Parse(Request.Form["Every"][0])
                };
            }
            catch
            {
                return Json(new { Success = false, Error = Resource.DestinationErrorMessage3 });
            }

            // ID 0 adds the record under providerId; any other ID edits the existing record.
            bool successfully = item.ID == 0
                ? dayTypesManager.Add(item, providerId)
                : dayTypesManager.Edit(item);

            if (successfully)
            {
                if (item.ID == 0)
                {
                    // item.Day is not set from the form here, so the logged text comes from the
                    // model's own value.
                    LogHelper.WriteStatus(User, this, string.Format("Add new Day Type for {0}.", item.Day));
                }
                else
                {
                    LogHelper.WriteStatus(User, this, string.Format("Day Type (id: {0}) was edited.", item.ID));
                }
            }

            return Json(new { Success = successfully });
        }


        [HttpPost]
        public IActionResult GetDayType(int id)
        {
            // A null result gives Success false and a null Item.
            FullDayTypeModel item = dayTypesManager.Get(id);
            return Json(new { Success = item != null, Item = item });
        }

        [Route("ProvidesAndRates/DayTypes/Export/{ID:int}/{Year:int}")]
        [HttpPost]
        public async Task<IActionResult> Export(int ID, int Year, string type)
        {
            try
            {
                // Headers are set on each export, so the file uses the labels of the current
                // request's culture.
                LocalizationForExport();

                // Save receives the manager itself, which carries the rows, format and headers.
                dayTypesManager.ForExport = dayTypesManager.Load(ID, Year);
                TariscopeExportFileManager fl = new TariscopeExportFileManager();
                fl.ExportResult += ManagerExportResult;
                string ExportFilePath = TempPathManager.GetTempFileName(type);
                // A missing or unknown type falls back to Excel; csv appends ".txt" to the temp
                // name from GetTempFileName("csv").
                switch (type)
                {
                    case "html":
                        dayTypesManager.Format = ExportTo.Html;
                        break;
                    case "csv":
                        {
                            ExportFilePath += ".txt";
                            dayTypesManager.Format = ExportTo.Csv;
                        }
                        break;
                    case "pdf":
                        dayTypesManager.Format = ExportTo.Pdf;
                        break;
                    case "xlsx":
                    default:
                        dayTypesManager.Format = ExportTo.Excel;
                        break;
                }
                await fl.Save(dayTypesManager.Format, dayTypesManager, ExportFilePath);
                LogHelper.WriteStatus(User, this, "Export Day types to " + type + ".");
                // With the path stored here, DownloadExport accepts only this exact file for this
                // session.
                HttpContext.Session.SetString(EXPORT_FILE_KEY, ExportFilePath);
                return Json(new { success = ExportSuccess, file = ExportFilePath });
            }
            catch (Exception e)
            {
                // Any failure during setup or Save returns success false with the exception
                // message and stack trace.
                return Json(new { success = false, error = e.Message, stack = e.StackTrace });
            }
        }

        [HttpGet]
        public FileResult DownloadExport(string file, string type, string filename = "Export_day_types")
        {
            // Three checks in order: a non-blank path, a location under the temp folder, and
            // equality with the path Export stored.
            if (!string.IsNullOrWhiteSpace(file) && IsInTempFolder(file, type) && file == HttpContext.Session.GetString(EXPORT_FILE_KEY))
            {
                // The bytes are read into memory before the delete, so the response is served
                // after the file is gone from disk.
                byte[] fileBytes = System.IO.File.ReadAllBytes(file);
                if (System.IO.File.Exists(file))
                {
                    System.IO.File.Delete(file);
                }

                // The name adds year, month, day, hour, minute and second without padding, then
                // the type as extension, such as Export_day_types_ followed by those digits and
                // ".xlsx".
                return File(fileBytes, "application/octet-stream",
                    $"{filename}_{DateTime.Now.Year}{DateTime.Now.Month}{DateTime.Now.Day}{DateTime.Now.Hour}{DateTime.Now.Minute}{DateTime.Now.Second}.{type}");
            }

            return null;
        }

        [NonAction]
        private static bool IsInTempFolder(string file, string type)
        {
            // The temp folder comes from a fresh temp name for the same type, so file must sit in
            // that directory or below it.
            string tempFolder = Path.GetDirectoryName(Path.GetFullPath(TempPathManager.GetTempFileName(type)));
            if (string.IsNullOrEmpty(tempFolder))
            {
                return false;
            }

            // The trailing separator stops a sibling folder with the same prefix: base /tmp/x/
            // rejects /tmp/xy/file.
            string basePath = tempFolder.EndsWith(Path.DirectorySeparatorChar.ToString())
                ? tempFolder
                : tempFolder + Path.DirectorySeparatorChar;
            // GetFullPath resolves ".." segments before the case-insensitive prefix test, so
            // /tmp/x/../y/f becomes /tmp/y/f and fails.
            string fullPath = Path.GetFullPath(file);
            return fullPath.StartsWith(basePath, StringComparison.OrdinalIgnoreCase);
        }

        [NonAction]
        private void ManagerExportResult(object sender, ExportResultEventArgs e)
        {
            ExportSuccess = e.Successful;
        }

        [NonAction]
        private void LocalizationForExport()
        {
            // Header slots 0 to 4 name the exported columns: ID, day, description, day type and
            // the every-year flag.
            dayTypesManager.ColumnHeaders[0] = "ID";
            dayTypesManager.ColumnHeaders[1] = Resource.DayTypesDay;
            dayTypesManager.ColumnHeaders[2] = Resource.CustomerServicesTableDescription;
            dayTypesManager.ColumnHeaders[3] = Resource.DayTypesDayType;
            dayTypesManager.ColumnHeaders[4] = Resource.DayTypesEveryYear;
        }
    }
}
