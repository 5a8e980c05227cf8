/*
 * Manages service day types by year: listing with search and cookie-stored sorting, adding,
 * editing, deleting, and exporting a year's list to a file. DayTypesServicesManager does the
 * storage, filtering and sorting; the controller parses the form input, logs successful changes
 * and fills localized texts. Sort state is read from request cookies by ReadCookies before any
 * sort value is used or changed. Export and DownloadExport follow a two-step pattern: the export
 * path is stored in session, and the download serves and deletes only that file when it sits in
 * the temp export folder.
 */
using Microsoft.AspNetCore.Authorization;
using Microsoft.AspNetCore.Http;
using Microsoft.AspNetCore.Mvc;
using QuataRo.Tariscope.WebAdministration.Controllers.Base;
using QuataRo.Tariscope.WebAdministration.Export;
using QuataRo.Tariscope.WebAdministration.Helpers;
using QuataRo.Tariscope.WebAdministration.Managers;
using QuataRo.Tariscope.WebAdministration.Managers.Managers;
using QuataRo.Tariscope.WebAdministration.Models;
using QuataRo.Tariscope.WebAdministration.Resources;
using System;
using System.IO;
using System.Threading.Tasks;

namespace QuataRo.Tariscope.WebAdministration.Controllers
{
    public class DayTypesServicesController : BaseManagementController
    {

        private readonly DayTypesServicesManager dayTypesServicesManager;

        public DayTypesServicesController(DayTypesServicesManager dayTypesServicesManager)
        {
            this.dayTypesServicesManager = dayTypesServicesManager;
        }

        [Route("Services/DayTypes")]
        public IActionResult Index()
        {
            // Writes localized names into slots 1 to 4 of the DayTypeStr array on DayTypesManager;
            // slot 0 is left untouched, and the values follow the culture of the latest request to
            // this page.
            DayTypesManager.DayTypeStr[1] = Resource.DayTypeWorkday;
            DayTypesManager.DayTypeStr[2] = Resource.DayTypeSaturday;
            DayTypesManager.DayTypeStr[3] = Resource.DayTypeSunday;
            DayTypesManager.DayTypeStr[4] = Resource.DayTypeHoliday;
            return View();
        }
        [Route("Services/DayTypes/Search/{Year:int}")]
        [HttpGet]
        public IActionResult Search(int Year, string Search)
        {
            // ReadCookies must run first so SortColumnName and IsAsc reflect the client's saved
            // sort before they go to the view and to Sort.
            dayTypesServicesManager.ReadCookies(Request, Response);

            ViewBag.SortColName = dayTypesServicesManager.SortColumnName;
            ViewBag.SortDir = dayTypesServicesManager.IsAsc;

            // Pipeline order is load the year, filter by the search text, then sort, so sorting
            // only touches the matching rows.
            return PartialView("~/Views/DayTypes/DayTypesTable.cshtml", dayTypesServicesManager.Sort(dayTypesServicesManager.Search(dayTypesServicesManager.Load(Year), Search)));
        }

        [HttpPost]
        public IActionResult SetSort(string colName)
        {
            // Current sort state is loaded before SetSort so the change is applied relative to it;
            // the new state is written back through Response.
            dayTypesServicesManager.ReadCookies(Request, Response);
            dayTypesServicesManager.SetSort(Response, colName);
            return Json(new { Success = true });
        }

        [Authorize(Roles = "admin")]
        [Route("Services/DayTypes/Edit")]
        [HttpPost]
        public IActionResult Edit()
        {
            FullDayTypeModel DayType;
            bool IsSuccess;

            try
            {
                var form = Request.Form;
                DayType = new FullDayTypeModel();
                // A missing form key or an unparsable ID, DayType or Every value throws here and
                // lands in the catch, which returns a generic error instead of a partial model.
                DayType.ID = int.Parse(form["ID"][0]);
                DayType.DayType = int.Parse(form["DayType"][0]);
                DayType.Description = form["Description"][0];
                DayType.DayStr = form["DayStr"][0];
                DayType.EveryYear = bool.Parse(form["Every"][0]);
            }
            catch (Exception e)
            {
                return Json(new { Success = false, Error = Resource.DestinationErrorMessage3 });
            }

            // ID 0 marks a new record and routes to Add; any other ID is treated as an existing
            // record to update.
            IsSuccess = DayType.ID == 0 ? dayTypesServicesManager.Add(DayType) : dayTypesServicesManager.Edit(DayType);

            if (IsSuccess)
            {
                // Logging happens only after a successful save, and the message depends on the
                // same ID 0 rule used to choose Add or Edit.
                if (DayType.ID == 0)
                {
                    LogHelper.WriteStatus(User, this, string.Format("Add a new Services Day Type for {0}.", DayType.Day));
                }
                else
                {
                    LogHelper.WriteStatus(User, this, string.Format("Services Day Type (id: {0}) was edited.", DayType.ID));
                }
            }

            return Json(new { Success = IsSuccess });
        }
        [HttpPost]
        public IActionResult GetDayType(int id)
        {
            var dt = dayTypesServicesManager.Get(id);
            // dt is returned even when null, so the client sees Success = false alongside a null
            // dt.
            return Json(new { Success = dt != null, dt });
        }
        [Authorize(Roles = "admin")]
        [Route("Services/DayTypes/Delete/{ID:int}")]
        [HttpPost]
        public IActionResult Delete(int ID)
        {
            // ID 0 is rejected without calling the manager, matching the convention that 0 means a
            // not-yet-saved record.
            if (ID == 0)
            {
                LogHelper.WriteStatus(User, this, "Cannot remove Service Day Type.");
                return Json(new { Success = false });
            }

            var result = dayTypesServicesManager.Delete(ID);

            if (result)
            {
                LogHelper.WriteStatus(User, this, string.Format("Servicde Day Type (id: {0}) removed.", ID));
            }

            return Json(new { Success = result });
        }

        /// <summary>
        /// Set by ManagerExportResult during Save; it stays false if ExportResult is never raised.
        /// </summary>
        private bool ExportSuccess;
        private const string EXPORT_FILE_KEY = "TariscopeDayTypesServicesExportFile";
        [Route("Service/DayTypes/Export/{Year:int}")]
        [HttpPost]
        public async Task<IActionResult> Export(int Year, string type)
        {
            try
            {
                // Headers are set before Save because the manager object itself is passed to Save
                // as the data source.
                LocalizationForExport();

                // The whole year is exported without applying the page's search text or sort.
                dayTypesServicesManager.ForExport = dayTypesServicesManager.Load(Year);

                var manager = new TariscopeExportFileManager();
                manager.ExportResult += ManagerExportResult;
                var ExportFilePath = TempPathManager.GetTempFileName(type);

                switch (type)
                {
                    case "html":
                        dayTypesServicesManager.Format = ExportTo.Html;
                        break;
                    case "csv":
                        // The ".txt" suffix goes on the generated temp name; the downloaded file
                        // is still named with the requested type as its extension.
                        ExportFilePath += ".txt";
                        dayTypesServicesManager.Format = ExportTo.Csv;
                        break;
                    case "pdf":
                        dayTypesServicesManager.Format = ExportTo.Pdf;
                        break;
                    case "xlsx":
                    // Unknown or missing types fall back to Excel.
                    default:
                        dayTypesServicesManager.Format = ExportTo.Excel;
                        break;
                }

                await manager.Save(dayTypesServicesManager.Format, dayTypesServicesManager, ExportFilePath);

                LogHelper.WriteStatus(
                    User,
                    this,
                    "Export Serivce Day types to " + type + "."
                );

                // Only this latest path in the session can pass the check in DownloadExport.
                HttpContext.Session.SetString(EXPORT_FILE_KEY, ExportFilePath);
                return Json(new { Success = ExportSuccess, file = ExportFilePath });
            }
            catch (Exception e)
            {
                return Json(new { Success = false, error = e.Message, stack = e.StackTrace });
            }
        }

        [HttpGet]
        public FileResult DownloadExport(string file, string type, string filename = "Export_service_day_types")
        {
            // The path must be non-blank, sit in the same directory as a temp file for this type
            // (compared after GetFullPath, ignoring case), and equal the session value set by
            // Export.
            if (!string.IsNullOrWhiteSpace(file) && IsInExportFolder(file, type) && file == HttpContext.Session.GetString(EXPORT_FILE_KEY))
            {
                var fileBytes = System.IO.File.ReadAllBytes(file);
                if (System.IO.File.Exists(file))
                    System.IO.File.Delete(file);
                // The download name is filename, an underscore, then year, month, day, hour,
                // minute and second with no padding or separators, then "." and type.
                return File(fileBytes, "application/octet-stream", string.Format("{0}_{1}{2}{3}{4}{5}{6}.{7}", filename, DateTime.Now.Year, DateTime.Now.Month, DateTime.Now.Day, DateTime.Now.Hour, DateTime.Now.Minute, DateTime.Now.Second, type));
            }
            return null;
        }

        [NonAction]
        private static bool IsInExportFolder(string file, string type)
        {
            var exportFolder = Path.GetDirectoryName(Path.GetFullPath(TempPathManager.GetTempFileName(type)));
            var fileFolder = Path.GetDirectoryName(Path.GetFullPath(file));
            return string.Equals(fileFolder, exportFolder, StringComparison.OrdinalIgnoreCase);
        }

        [NonAction]
        private void ManagerExportResult(object sender, ExportResultEventArgs e)
        {
            ExportSuccess = e.Successful;
        }

        [NonAction]
        private void LocalizationForExport()
        {
            // The first column header is the literal "ID"; the other four come from resources and
            // follow the current request's culture.
            dayTypesServicesManager.ColumnHeaders[0] = "ID";
            dayTypesServicesManager.ColumnHeaders[1] = Resource.DayTypesDay;
            dayTypesServicesManager.ColumnHeaders[2] = Resource.CustomerServicesTableDescription;
            dayTypesServicesManager.ColumnHeaders[3] = Resource.DayTypesDayType;
            dayTypesServicesManager.ColumnHeaders[4] = Resource.DayTypesEveryYear;
        }
    }
}
