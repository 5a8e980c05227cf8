/*
 * Serves the reporting pages. It lists and searches report definitions by folder, queues report
 * runs on a shared server, shows and serves the finished output files, and exports the report list
 * to a downloadable file. Per-user preferences are kept in cookies through the store-data manager:
 * the last chosen group, orientation, margins and paper format. These cookie keys tie
 * GetPageFormat, SetPageFormat, GetReportStartup and RunReport together. A run flows from
 * RunReport into mainServer.ReportQueue, then Show pops the result by user and request id, and
 * Open or DownloadReport serve the file from the temp reports folder. Export keeps its output path
 * in session so that DownloadExport returns only that file and deletes it after reading.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading.Tasks;
using Microsoft.AspNetCore.Authorization;
using Microsoft.AspNetCore.Http;
using Microsoft.AspNetCore.Mvc;
using QuataRo.Tariscope.WebAdministration.Controllers.Base;
using QuataRo.Tariscope.WebAdministration.Export;
using QuataRo.Tariscope.WebAdministration.Reporting.Enums;
using QuataRo.Tariscope.WebAdministration.Reporting.Managers;
using QuataRo.Tariscope.WebAdministration.Helpers;
using QuataRo.Tariscope.WebAdministration.Reporting.Models;
using QuataRo.Tariscope.WebAdministration.Filters;
using QuataRo.Tariscope.WebAdministration.Managers;
using QuataRo.Tariscope.WebAdministration.Server.Extensions;
using QuataRo.Tariscope.WebAdministration.Server.Reporter;
using QuataRo.Tariscope.WebAdministration.Server.Services;
using QuataRo.Tariscope.WebAdministration.Settings;
using Res = QuataRo.Tariscope.WebAdministration.Resources;

namespace QuataRo.Tariscope.WebAdministration.Controllers
{
    /// <summary>
    /// Every action needs the "adminandreport" policy. Some actions narrow this further to the
    /// admin role, and others branch on User.IsInRole("admin") inside.
    /// </summary>
    [ServiceFilter(typeof(AccessMenuItems))]
    [TypeFilter(typeof(LicenseOverflowGlobal))]
    [Authorize(Policy = "adminandreport")]
    public class ReportingController : BaseManagementController
    {
        #region Constants

        /// <summary>
        /// The cookie stores the folder selector value used by Search. "-1" means all reports, "-2"
        /// the reports path, "-3" the shared reports path, and any other value is used as a folder
        /// name.
        /// </summary>
        private const string SAVED_GROUP_KEY = "saved_group_key";
        private const string REPORT_ORIENTATION_KEY = "report_default_type_oritentation_key";
        private const string REPORT_MARGIN_LEFT_KEY = "report_default_type_margin_left_key";
        private const string REPORT_MARGIN_RIGHT_KEY = "report_default_type_margin_right_key";
        private const string REPORT_MARGIN_TOP_KEY = "report_default_type_margin_top_key";
        private const string REPORT_MARGIN_BOTTOM_KEY = "report_default_type_margin_bottom_key";
        private const string REPORT_PAGE_FORMAT_KEY = "report_default_page_format_key";
        /// <summary>
        /// This name is passed to the startup view as ViewBag.FilterVarName.
        /// </summary>
        private const string REPORT_FILTER_VARIABLE_NAME = "Filter";
        /// <summary>
        /// This session key holds the last exported file path. DownloadExport serves a file only
        /// when its argument equals this stored value exactly.
        /// </summary>
        private const string EXPORT_FILE_KEY = "TariscopeReportingExportFile";

        #endregion

        #region Fields

        /// <summary>
        /// ManagerExportResult sets this flag while Export awaits Save, and Export reads it
        /// afterwards. It stays false unless the event reports success.
        /// </summary>
        private bool ExportSuccess;

        private readonly ReportsManager reportsManager;

        private readonly ReportingStoreDataManager reportingStoreDataManager;

        private readonly MainServer mainServer;

        private readonly IHttpContextAccessor accessor;

        #endregion

        #region Constructors

        /// <summary>
        /// All four dependencies are injected and kept for the whole request.
        /// </summary>
        public ReportingController(ReportsManager reportsManager, ReportingStoreDataManager reportingStoreDataManager, MainServer mainServer, IHttpContextAccessor accessor)
        {
            this.reportsManager = reportsManager;
            this.reportingStoreDataManager = reportingStoreDataManager;
            this.mainServer = mainServer;
            this.accessor = accessor;
        }

        #endregion

        #region Main

        /// <summary>
        /// IsAdmin and the folder list feed the group selector on the main page.
        /// </summary>
        [Route("Reporting")]
        [HttpGet]
        public IActionResult Index()
        {
            ViewBag.IsAdmin = User.IsInRole("admin");
            ViewBag.Groups = reportsManager.GetFolders();

            return View();
        }

        [Route("Reporting/Search")]
        [HttpGet]
        public IActionResult Search(string FolderName, string SearchParam)
        {
            var isAdmin = User.IsInRole("admin");

            // Only admins persist the chosen group, because GetSavedGroup always answers "-3" for
            // other users.
            if (isAdmin)
            {
                reportingStoreDataManager.WriteCookie(Response, SAVED_GROUP_KEY, FolderName);
            }

            var isAll = false;
            var isShared = false;

            // These sentinel values from the selector are mapped to real folders. "-1" keeps
            // FolderName unchanged and sets isAll instead.
            if (FolderName == "-1")
            {
                isAll = true;
            }
            else if (FolderName == "-2")
            {
                FolderName = TariscopeSettings.Paths.ReportsPath;
            }
            else if (FolderName == "-3")
            {
                FolderName = TariscopeSettings.Paths.SharedReportsPath;
            }

            // Non-admins always get the shared list, whatever they selected. For example, a
            // non-admin sending "-1" has isAll reset and receives GetSharedReports.
            if (!isAdmin)
            {
                isAll = false;
                isShared = true;
            }

            // The cookies must be read before SortColumnName and IsAsc are used, or the view and
            // Sort would not see the stored sort state.
            reportingStoreDataManager.ReadCookies(Request, Response);

            ViewBag.SortColName = reportingStoreDataManager.SortColumnName;
            ViewBag.SortDir = reportingStoreDataManager.IsAsc;

            var inputList = new List<LightReportModel>();
            if (isAll)
                inputList = reportsManager.GetAllReports();
            else if (isShared)
                inputList = reportsManager.GetSharedReports();
            else
                inputList = reportsManager.GetReports(FolderName);

            // The list is first filtered by SearchParam, then sorted by the stored column and
            // direction, then rendered as the table partial.
            return PartialView("ReportsTable", reportingStoreDataManager.Sort(reportsManager.Search(inputList, SearchParam)));
        }


        /// <summary>
        /// This mirrors the role split in Search: admins get every report, and other users get only
        /// shared ones.
        /// </summary>
        [Route("Reporting/GetAll")]
        [HttpPost]
        public IActionResult LoadAllReports()
        {
            List<LightReportModel> result;

            if (User.IsInRole("admin"))
            {
                result = reportsManager.GetAllReports();
            }
            else
            {
                result = reportsManager.GetSharedReports();
            }

            return Json(new { success = true, reports = result });
        }

        [Route("Reporting/SetSort")]
        [HttpPost]
        public IActionResult SetSort(string colName)
        {
            // The stored sort state is loaded before SetSort writes the new column, following the
            // same read-first order as Search.
            reportingStoreDataManager.ReadCookies(Request, Response);
            reportingStoreDataManager.SetSort(Response, colName);

            return Json(new { success = true });
        }

        [Route("Reporting/GetPageFormat")]
        [HttpPost]
        public IActionResult GetPageFormat()
        {
            // The fallbacks apply when a cookie is missing: orientation "0", margins "25", format
            // "4". GetReportStartup falls back to "5" for margins, so the two can show different
            // defaults before any cookie is written.
            return Json(new
            {
                success = true,
                ori = reportingStoreDataManager.ReadCookie(Request, Response, REPORT_ORIENTATION_KEY, "0"),
                ml = reportingStoreDataManager.ReadCookie(Request, Response, REPORT_MARGIN_LEFT_KEY, "25"),
                mr = reportingStoreDataManager.ReadCookie(Request, Response, REPORT_MARGIN_RIGHT_KEY, "25"),
                mt = reportingStoreDataManager.ReadCookie(Request, Response, REPORT_MARGIN_TOP_KEY, "25"),
                mb = reportingStoreDataManager.ReadCookie(Request, Response, REPORT_MARGIN_BOTTOM_KEY, "25"),
                fr = reportingStoreDataManager.ReadCookie(Request, Response, REPORT_PAGE_FORMAT_KEY, "4")
            });
         }

        /// <summary>
        /// The int constraints make any non-integer segment fail to match this route. FR is logged
        /// after the letter A, so FR 4 is recorded as "format - A4".
        /// </summary>
        [Route("Reporting/SetPageFormat/{Ori:int}/{ML:int}/{MR:int}/{MT:int}/{MB:int}/{FR:int}")]
        [HttpPost]
        public IActionResult SetPageFormat(int Ori, int ML, int MR, int MT, int MB, int FR)
        {
            reportingStoreDataManager.WriteCookie(Response, REPORT_ORIENTATION_KEY, Ori.ToString());
            reportingStoreDataManager.WriteCookie(Response, REPORT_MARGIN_LEFT_KEY, ML.ToString());
            reportingStoreDataManager.WriteCookie(Response, REPORT_MARGIN_RIGHT_KEY, MR.ToString());
            reportingStoreDataManager.WriteCookie(Response, REPORT_MARGIN_TOP_KEY, MT.ToString());
            reportingStoreDataManager.WriteCookie(Response, REPORT_MARGIN_BOTTOM_KEY, MB.ToString());
            reportingStoreDataManager.WriteCookie(Response, REPORT_PAGE_FORMAT_KEY, FR.ToString());
            QuataRo.Tariscope.WebAdministration.Helpers.LogHelper.WriteStatus(User, this, "Page format was changed to {" +
                Ori + "|" + ML + "|" + MR + "|" + MT + "|" + MB + "}" +
                ", format - A" + FR);

            return Json(new { success = true });
        }

        [Route("Reporting/GetSavedGroup")]
        [HttpPost]
        public IActionResult GetSavedGroup()
        {
            var isAdmin = User.IsInRole("admin");
            // Admins receive their stored group, or "-2" when none is stored. Everyone else always
            // receives "-3", the shared folder.
            return Json(new { success = true, groupValue = isAdmin ? reportingStoreDataManager.ReadCookie(Request, Response, SAVED_GROUP_KEY, "-2") : "-3" });
        }

        #endregion

        #region Public Actions

        [Authorize(Roles = "admin")]
        [Route("Reporting/ShareReport")]
        [HttpPost]
        public IActionResult ShareReport([FromForm] string ReportFilePath)
        {
            // The status line is written only when MakeReportPublic reports success.
            var success = reportsManager.MakeReportPublic(ReportFilePath);

            if (success)
            {
                LogHelper.WriteStatus(User, this, $"Report - '{Path.GetFileName(ReportFilePath)}' moved to the public access.");
            }

            return Json(new { success = success });
        }

        [Authorize(Roles = "admin")]
        [Route("Reporting/UnShareReport")]
        [HttpPost]
        public IActionResult UnShareReport([FromForm] string ReportFilePath)
        {
            // The status line is written before MakeReportPrivate runs, so it appears whatever
            // that call returns.
            LogHelper.WriteStatus(User, this, $"Report - '{Path.GetFileName(ReportFilePath)}' removed from the public access.");

            return Json(new { success = reportsManager.MakeReportPrivate(ReportFilePath) });
        }

        #endregion

        #region Run Report Actions

        [Route("Reporting/GetReportData")]
        [HttpPost]
        public IActionResult GetReportData(string ReportFile)
        {
            // success is false exactly when no metadata could be read for the given file.
            var reportModel = reportsManager.GetMetadataInfo(ReportFile);
            return Json(new { success = reportModel != null, data = reportModel });
        }

        [Route("Reporting/GetFileData")]
        [HttpPost]
        public IActionResult GetFileData()
        {
            // Only the first uploaded file is used, and a request without files returns success
            // false.
            var responseFile = Request.Form.Files.FirstOrDefault();

            if (responseFile == null)
            {
                return Json(new { success = false });
            }

            // The upload is saved under the temp TariscopeWebAdmin folder, and metadata is read
            // from that copy. RunReport lets non-admins run files from the same folder.
            string fName = SaveFileToTemp(responseFile);

            var reportModel = reportsManager.GetMetadataInfo(fName);
            return Json(new { success = reportModel != null, data = reportModel });
        }

        /// <summary>
        /// This shares its route with the POST GetReportData, and the HTTP verb selects which
        /// action runs. Margin defaults here are "5", unlike the "25" used in GetPageFormat.
        /// </summary>
        [Route("Reporting/GetReportData")]
        [HttpGet]
        public IActionResult GetReportStartup(string ReportFile)
        {
            ViewBag.Orientation = reportingStoreDataManager.ReadCookie(Request, Response, REPORT_ORIENTATION_KEY, "0");
            ViewBag.MarginLeft = reportingStoreDataManager.ReadCookie(Request, Response, REPORT_MARGIN_LEFT_KEY, "5");
            ViewBag.MarginRight = reportingStoreDataManager.ReadCookie(Request, Response, REPORT_MARGIN_RIGHT_KEY, "5");
            ViewBag.MarginTop = reportingStoreDataManager.ReadCookie(Request, Response, REPORT_MARGIN_TOP_KEY, "5");
            ViewBag.MarginBottom = reportingStoreDataManager.ReadCookie(Request, Response, REPORT_MARGIN_BOTTOM_KEY, "5");
            ViewBag.PageFormat = reportingStoreDataManager.ReadCookie(Request, Response, REPORT_PAGE_FORMAT_KEY, "4");

            // Collects the localized, lower-cased "From" label for every configured culture, so
            // the view can recognize a start-date parameter in any language.
            var cultures = new List<string>();
            var currentCulture = System.Globalization.CultureInfo.CurrentCulture;
            var currentUICulture = System.Globalization.CultureInfo.CurrentUICulture;

            foreach (var culture in TariscopeSettings.Server.Cultures)
            {
                // The resource lookup follows the current UI culture, so both cultures are
                // switched before each label is read.
                System.Globalization.CultureInfo.CurrentCulture = new System.Globalization.CultureInfo(culture);
                System.Globalization.CultureInfo.CurrentUICulture = new System.Globalization.CultureInfo(culture);

                cultures.Add(Resources.Resource.From.ToLower());
            }

            // The original cultures are restored so the rest of the request renders in the user's
            // own language, not the last culture in the loop.
            System.Globalization.CultureInfo.CurrentCulture = currentCulture;
            System.Globalization.CultureInfo.CurrentUICulture = currentUICulture;

            ViewBag.FromDateLabels = cultures;
            ViewBag.FilterVarName = REPORT_FILTER_VARIABLE_NAME;

            return PartialView("ReportStartup", reportsManager.LoadReportInfo(ReportFile));
        }

        [Route("Reporting/RunReport")]
        [HttpPost]
        public IActionResult RunReport()
        {
            var pageSettings = new ReportPageSettings();

            string reportFile = Request.Form["ReportFilePath"];
            // Each doubled backslash in the posted path is collapsed to a single one before the
            // folder checks below.
            reportFile = reportFile.Replace("\\\\", "\\");
            // Non-admins may run only files under the shared reports folder or under the temp
            // upload folder written by SaveFileToTemp. Anything else returns success false.
            if (!User.IsInRole("admin") && !IsPathInFolder(TariscopeSettings.Paths.SharedReportsPath, reportFile) && !IsPathInFolder(Path.GetTempPath() + "\\TariscopeWebAdmin\\", reportFile))
            {
                return Json(new { success = false });
            }
            string jsonVars = Request.Form["JsonVars"];
            string outFormat = Request.Form["FileFormat"];

            // A failed or missing parse leaves 0, so an absent PageFormat is cast to enum value 0.
            int pageFormatInt;
            int.TryParse(Request.Form["PageFormat"], out pageFormatInt);
            pageSettings.PageFormat = (PageFormatEnum)pageFormatInt;

            // The margins use double.TryParse with the current culture, and unparseable text
            // yields 0. IsLandscape is false unless the posted value parses as true.
            double.TryParse(Request.Form["MarginL"], out pageSettings.MarginLeft);
            double.TryParse(Request.Form["MarginR"], out pageSettings.MarginRight);
            double.TryParse(Request.Form["MarginT"], out pageSettings.MarginTop);
            double.TryParse(Request.Form["MarginB"], out pageSettings.MarginBottom);
            bool.TryParse(Request.Form["IsLandscape"], out pageSettings.IsLandscape);

            var reportRunData = new ReportRunData(pageSettings, reportFile, jsonVars, outFormat, TariscopeSettings.Paths.TempReportsFolder, User.Identity.Name);
            // The name is built from the user name, unpadded date and time parts (month 3 is
            // written as "3") and the hash of jsonVars, which can be negative. Open,
            // DownloadReport and DeleteHistoryItem depend on the user name appearing in this file
            // name.
            reportRunData.SetOutputFileName($"{User.Identity.Name}-{DateTime.Now.Year}-{DateTime.Now.Month}-{DateTime.Now.Day}-{DateTime.Now.Hour}-{DateTime.Now.Minute}-{DateTime.Now.Second}-{jsonVars.GetHashCode()}");

            // The submitted settings become the stored defaults for the next startup form and for
            // GetPageFormat.
            reportingStoreDataManager.WriteCookie(Response, REPORT_MARGIN_LEFT_KEY, pageSettings.MarginLeft.ToString());
            reportingStoreDataManager.WriteCookie(Response, REPORT_MARGIN_RIGHT_KEY, pageSettings.MarginRight.ToString());
            reportingStoreDataManager.WriteCookie(Response, REPORT_MARGIN_TOP_KEY, pageSettings.MarginTop.ToString());
            reportingStoreDataManager.WriteCookie(Response, REPORT_MARGIN_BOTTOM_KEY, pageSettings.MarginBottom.ToString());

            // Orientation is stored as "1" or "0", the same encoding GetPageFormat returns as ori.
            if (pageSettings.IsLandscape)
            {
                reportingStoreDataManager.WriteCookie(Response, REPORT_ORIENTATION_KEY, "1");
            }
            else
            {
                reportingStoreDataManager.WriteCookie(Response, REPORT_ORIENTATION_KEY, "0");
            }

            // The parsed integer is stored, so a value that failed to parse is stored as "0".
            reportingStoreDataManager.WriteCookie(Response, REPORT_PAGE_FORMAT_KEY, pageFormatInt.ToString());

            // The run is only queued here, so the response returns at once. The output is picked
            // up later through Show.
            mainServer.ReportQueue(reportRunData);

            LogHelper.WriteStatus(User, this, $"Report - '{Path.GetFileName(reportFile)}' added in the queue");

            return Json(
                new
                {
                    success = true
                });
        }

        [Route("Reporting/Show")]
        [HttpGet]
        public IActionResult Show(string RequestId)
        {
            // The queued result is looked up by user name and request id. A null result, meaning
            // no match, redirects to the not-found page.
            var reportResponce = mainServer.ReportPop(User.Identity.Name, RequestId);

            if (reportResponce == null)
            {
                return RedirectToAction("NotFoundView", "Errors");
            }

            var reportRunData = reportResponce.Data.GetReportRunData();
            var outputFileName = reportRunData.GetSavePath;

            // Success requires both the Completed state and an output file that exists on disk.
            // Only the bare file name is passed to the view.
            var reportItem = new CompletedReportModel()
            {
                IsSuccess = reportResponce.State == ReportStateType.Completed && System.IO.File.Exists(outputFileName),
                Name = reportsManager.GetReportName(reportRunData.ReportFilePath),
                OutputFileName = System.IO.Path.GetFileName(outputFileName)
            };

            return View("ReportFrame", reportItem);
        }

        [Route("Reporting/Open")]
        [HttpGet]
        public IActionResult Open(string FileName)
        {
            // The file name must contain the user's name, compared case-insensitively, and must
            // resolve inside the temp reports folder. The same pair of checks guards
            // DownloadReport and DeleteHistoryItem.
            if (!FileName.ToLower().Contains(User.Identity.Name.ToLower()))
            {
                return RedirectToAction("NotFoundView", "Errors");
            }

            if (!IsPathInFolder(TariscopeSettings.Paths.TempReportsFolder, FileName))
            {
                return RedirectToAction("NotFoundView", "Errors");
            }

            var result = new CompletedReportModel()
            {
                IsSuccess = System.IO.File.Exists(System.IO.Path.Combine(TariscopeSettings.Paths.TempReportsFolder, FileName)),
                Name = System.IO.Path.GetFileNameWithoutExtension(FileName),
                OutputFileName = FileName
            };

            return View("ReportFrame", result);
        }

        [Route("Reporting/Download/{ReportName}")]
        [HttpGet]
        public FileResult DownloadReport(string ReportName)
        {
            // When either check fails, the action returns null and no file is sent.
            if (!ReportName.ToLower().Contains(User.Identity.Name.ToLower()) || !IsPathInFolder(TariscopeSettings.Paths.TempReportsFolder, ReportName))
            {
                return null;
            }

            LogHelper.WriteStatus(User, this, $"Download report - '{ReportName}'.");

            // The content type is chosen by how the name ends, with no dot required. Names ending
            // in "pdf" get application/pdf, "html" gets text/html, and all others are sent as a
            // binary stream.
            var map = "application/octet-stream";

            if (ReportName.ToLower().EndsWith("pdf"))
                map = "application/pdf";
            else if (ReportName.ToLower().EndsWith("html"))
                map = "text/html";

            // FileStreamResult takes the stream and disposes it after writing the response.
            var fs = new FileStream(System.IO.Path.Combine(TariscopeSettings.Paths.TempReportsFolder, ReportName), FileMode.Open);

            return new FileStreamResult(fs, map);
        }

        #endregion

        #region Saved Items Actions

        [Route("Reporting/History")]
        [HttpGet]
        public IActionResult History()
        {
            // Lists the saved outputs belonging to the current user.
            return PartialView("SavedReportsTable", reportsManager.GetSavedReports(User.Identity.Name));
        }

        [Route("Reporting/DeleteHistoryItem")]
        [HttpPost]
        public IActionResult DeleteHistoryItem(string FileName)
        {
            // A refused request is logged and answered with success false, and nothing is deleted.
            if (!FileName.ToLower().Contains(User.Identity.Name.ToLower()) || !IsPathInFolder(TariscopeSettings.Paths.TempReportsFolder, FileName))
            {
                LogHelper.WriteStatus(User, this, $"Saved report - '{Path.GetFileName(FileName)}' cannot be removed.");

                return Json(new { success = false });
            }

            // A name that passes the checks but has no file on disk still ends with success true.
            if (System.IO.File.Exists(System.IO.Path.Combine(TariscopeSettings.Paths.TempReportsFolder, FileName)))
            {
                System.IO.File.Delete(System.IO.Path.Combine(TariscopeSettings.Paths.TempReportsFolder, FileName));
            }

            LogHelper.WriteStatus(User, this, $"Saved report - '{Path.GetFileName(FileName)}' removed.");

            return Json(new { success = true });
        }

        [Route("Reporting/DeleteAllHistoryItems")]
        [HttpPost]
        public IActionResult DeleteAllHistoryItems()
        {
            // Removes every saved output belonging to the current user in a single call.
            reportsManager.ClearSavedReports(User.Identity.Name);

            LogHelper.WriteStatus(User, this, $"Removed all saved reports.");

            return Json(new { success = true });
        }

        #endregion

        #region Export Actions

        [HttpPost]
        public async Task<IActionResult> Export(string type, string FolderName)
        {
            try
            {
                // The first two export column headers are localized before any rows are written.
                LocalizationForExport();

                var isAll = false;

                var isShared = false;

                // The folder sentinels and the non-admin override below follow the same rules as
                // Search.
                if (FolderName == "-1")
                {
                    isAll = true;
                }
                else if (FolderName == "-2")
                {
                    FolderName = TariscopeSettings.Paths.ReportsPath;
                }
                else if (FolderName == "-3")
                {
                    FolderName = TariscopeSettings.Paths.SharedReportsPath;
                }

                if (!User.IsInRole("admin"))
                {
                    isAll = false;
                    isShared = true;
                }

                // ForExport on the store-data manager is the data source, because the manager
                // itself is passed to Save.
                if (isAll)
                    reportingStoreDataManager.ForExport = reportsManager.GetAllReports();
                else if (isShared)
                    reportingStoreDataManager.ForExport = reportsManager.GetSharedReports();
                else
                    reportingStoreDataManager.ForExport = reportsManager.GetReports(FolderName);


                var _tariscopeExportFileManager = new TariscopeExportFileManager();
                // The handler must be attached before Save runs, because ExportSuccess is only set
                // when the event fires.
                _tariscopeExportFileManager.ExportResult += ManagerExportResult;

                // The temp file name depends on type. CSV output also gets ".txt" appended, and
                // any unknown type falls through to Excel.
                string ExportFilePath = Managers.Managers.TempPathManager.GetTempFileName(type);

                switch (type)
                {
                    case "html":
                        {
                            reportingStoreDataManager.Format = ExportTo.Html;
                        }
                        break;
                    case "csv":
                        {
                            ExportFilePath = ExportFilePath + ".txt";
                            reportingStoreDataManager.Format = ExportTo.Csv;
                        }
                        break;
                    case "pdf":
                        {
                            reportingStoreDataManager.Format = ExportTo.Pdf;
                        }
                        break;
                    case "xlsx":
                    default:
                        {
                            reportingStoreDataManager.Format = ExportTo.Excel;
                        }
                        break;
                }

                // Save is awaited before ExportSuccess is read, so the handler's result is already
                // in place when the JSON is built.
                await _tariscopeExportFileManager.Save(reportingStoreDataManager.Format, reportingStoreDataManager, ExportFilePath);
                LogHelper.WriteStatus(User, this, $"Export reports to {type}.");
                // The exact path is stored in session because DownloadExport compares against it.
                HttpContext.Session.SetString(EXPORT_FILE_KEY, ExportFilePath);
                return Json(new { success = ExportSuccess, url = ExportFilePath });
            }
            catch (Exception ex)
            {
                // On failure, the exception message and stack trace are returned to the client in
                // the JSON.
                return Json(new { success = false, message = ex.Message, strace = ex.StackTrace });
            }
        }

        [HttpGet]
        public FileResult DownloadExport(string @file, string type, string filename = "Export_tariscope_reports")
        {
            // The file is served only when it equals the path that Export stored in this session.
            if (!string.IsNullOrWhiteSpace(@file) && @file == HttpContext.Session.GetString(EXPORT_FILE_KEY))
            {
                // The allowed folder is taken from a fresh temp name for the same type, which
                // assumes GetTempFileName always uses one directory per type.
                string exportFolder = Path.GetDirectoryName(Managers.Managers.TempPathManager.GetTempFileName(type));

                if (!IsPathInFolder(exportFolder, @file))
                {
                    return null;
                }

                // The bytes are read into memory first, so the file can be deleted before the
                // response is sent.
                byte[] fileData = System.IO.File.ReadAllBytes(@file);

                if (System.IO.File.Exists(@file))
                {
                    System.IO.File.Delete(@file);
                }

                // The download name is the base name, the date and time digits with no separators,
                // then the type as extension. A CSV export is therefore sent as ".csv" although it
                // was stored with ".txt".
                return File(fileData, "application/octet-stream", $"{filename}_{DateTime.Now.Year}{DateTime.Now.Month}{DateTime.Now.Day}{DateTime.Now.Hour}{DateTime.Now.Minute}{DateTime.Now.Second}.{type}");
            }

            return null;
        }

        [NonAction]
        private void ManagerExportResult(object sender, ExportResultEventArgs e)
        {
            // Captures the outcome of the save that Export is currently awaiting.
            ExportSuccess = e.Successful;
        }

        #endregion

        #region Non action functions

        [NonAction]
        private static bool IsPathInFolder(string folder, string path)
        {
            // The root is normalized to end with exactly one separator, so a sibling such as
            // "C:\Temp2" does not match root "C:\Temp". An empty folder means the current
            // directory.
            string root = Path.GetFullPath(string.IsNullOrEmpty(folder) ? "." : folder)
                .TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) + Path.DirectorySeparatorChar;
            // Combine returns path unchanged when it is absolute, and GetFullPath resolves "..".
            // For example, "..\x" under "C:\Temp" becomes "C:\x" and fails the check.
            string fullPath = Path.GetFullPath(Path.Combine(root, path));
            return fullPath.StartsWith(root, StringComparison.OrdinalIgnoreCase);
        }

        [NonAction]
        private void LocalizationForExport()
        {
            // This overwrites Headers slots 0 and 1, so Headers must already have at least two
            // entries.
            reportingStoreDataManager.Headers[0] = QuataRo.Tariscope.WebAdministration.Resources.Resource.ProviderRatesName;
            reportingStoreDataManager.Headers[1] = QuataRo.Tariscope.WebAdministration.Resources.Resource.FileName;
        }

        [NonAction]
        public string SaveFileToTemp(IFormFile file)
        {
            // Uploads go into a fixed TariscopeWebAdmin subfolder of the system temp path.
            // RunReport lets non-admins run files from this same folder.
            string tempPath = Path.GetTempPath() + "\\TariscopeWebAdmin\\";

            if (!Directory.Exists(tempPath))
            {
                Directory.CreateDirectory(tempPath);
            }

            // GetFileName drops any directory part the client sent, so the file is written
            // directly in the temp folder.
            string fileName = Path.GetFileName(file.FileName);

            // FileMode.Create replaces an earlier upload with the same name.
            using (FileStream fs = new FileStream(tempPath + "\\" + fileName, FileMode.Create))
            {
                file.CopyTo(fs);
            }

            // The returned path is the one that GetFileData passes to GetMetadataInfo.
            return tempPath + "\\" + fileName;
        }

        #endregion
    }
}
