/*
 * Drives a call-details grid for one or more selected views and keeps all per-user state in the
 * session. An Index action stores the view ids, the table name read for the first id and two
 * layout flags; it must run before the read actions, which load that state back. ReadView creates
 * a new filter stack and stores it, and later actions load it, change it and write it back.
 * ReadPartialView pages through rows under the row limit and returns them as HTML strings. Export
 * writes a temp file and records its path in the session; DownloadExport serves that file once and
 * deletes it.
 */
using Microsoft.AspNetCore.Authorization;
using Microsoft.AspNetCore.Http;
using Microsoft.AspNetCore.Mvc;
using Microsoft.AspNetCore.Mvc.Filters;
using QuataRo.Shared.Export;
using QuataRo.Tariscope.WebAdministration.Controllers.Base;
using QuataRo.Tariscope.WebAdministration.Export;
using QuataRo.Tariscope.WebAdministration.Filters;
using QuataRo.Tariscope.WebAdministration.Helpers;
using QuataRo.Tariscope.WebAdministration.Managers;
using QuataRo.Tariscope.WebAdministration.Managers.Managers;
using QuataRo.Tariscope.WebAdministration.TariscopeViews.Managers;
using QuataRo.Tariscope.WebAdministration.TariscopeViews.Models;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading.Tasks;
using static QuataRo.Tariscope.WebAdministration.Helpers.SessionExtensions;

namespace QuataRo.Tariscope.WebAdministration.Conrollers
{
    [TypeFilter(typeof(LicenseOverflowGlobal))]
    [Authorize(Policy = "adminandcomp")]
    public class TariscopeViewsDetailsController : BaseManagementController
    {
        /// <summary>
        /// Session keys: each one names a single piece of per-user state that the actions share.
        /// </summary>
        private const string FILTERS_STACK_KEY = "TariscopeViewDetailsFiltersStack";
        private const string IDS_KEY = "TariscopeViewDetailsIds";
        private const string TABLE_NAME_KEY = "TariscopeViewDetailsTableName";
        private const string ROW_LIMIT_KEY = "TariscopeViewDetailsRowLimit";
        private const string LEFT_HEAD_POSITION_KEY = "TariscopeViewDetailsLeftHeadPosition";
        private const string HIDE_EMPTY_KEY = "TariscopeViewDetailsHideempty";
        private const string EXPORT_FILES_KEY = "TariscopeViewDetailsExportFiles";

        /// <summary>
        /// Export sets IsTop, ForExport and Format on this manager before passing the manager
        /// itself to the export file manager.
        /// </summary>
        private readonly TariscopeViewsCallsDetailsManager tariscopeViewsCallsDetailsManager;

        public TariscopeViewsDetailsController(TariscopeViewsCallsDetailsManager tariscopeViewsCallsDetailsManager)
        {
            this.tariscopeViewsCallsDetailsManager = tariscopeViewsCallsDetailsManager;
        }

        [Route("TariscopeViews/Details")]
        [HttpGet]
        public async Task<IActionResult> Index([FromQuery(Name = "ids")] long[] ids)
        {
            // An empty or missing ids array leaves an empty table name in the session; otherwise
            // only the first id is used, so ids [5, 7] look up the table name for 5.
            string tableName = "";
            if (ids != null && ids.Length > 0)
            {
                string newTableName = await tariscopeViewsCallsDetailsManager.GetTableName(ids[0]);
                tableName = newTableName;
            }
            // Opening the page resets the layout to top headers with empty values shown, and
            // ViewBag gives the view the same starting state.
            HttpContext.Session.SetLongArr(IDS_KEY, ids);
            HttpContext.Session.SetStringV(TABLE_NAME_KEY, tableName);
            HttpContext.Session.SetBool(LEFT_HEAD_POSITION_KEY, false);
            HttpContext.Session.SetBool(HIDE_EMPTY_KEY, false);
            ViewBag.LeftHead = false;
            ViewBag.HideEmpty = false;
            return View();
        }

        /// <summary>
        /// Collects the ids of every view that matches name, type, owner and group by reading rows
        /// from offset 0 with a count of 1000000000; a null group is sent as an empty string.
        /// </summary>
        [Route("TariscopeViews/DetailsAll")]
        [HttpGet]
        public async Task<IActionResult> Index(string Name, ViewTypeModel Type, ViewOwnerModel OwnerType, string OwnerName, string Group)
        {
            List<object[]> items = new TariscopeViewsManager().Read(
                new ViewModel
                {
                    Name = Name,
                    OwnerName = OwnerName,
                    ViewType = Type,
                    OwnerType = OwnerType,
                    Group = Group ?? "",
                },
                null,
                new List<string> { "ID" },
                null,
                null,
                0,
                1000000000,
                false,
                false).Rows;
            // Each row's first cell is parsed as a long, so a cell holding non-numeric text would
            // throw a FormatException here.
            long[] ids = items.Select(item => long.Parse(item[0].ToString())).ToArray();
            string tableName = "";
            // ToArray never returns null, so only the length check can skip the table-name lookup.
            if (ids != null && ids.Length > 0)
            {
                string newTableName = await tariscopeViewsCallsDetailsManager.GetTableName(ids[0]);
                tableName = newTableName;
            }
            HttpContext.Session.SetLongArr(IDS_KEY, ids);
            HttpContext.Session.SetStringV(TABLE_NAME_KEY, tableName);
            HttpContext.Session.SetBool(LEFT_HEAD_POSITION_KEY, false);
            HttpContext.Session.SetBool(HIDE_EMPTY_KEY, false);
            ViewBag.LeftHead = false;
            ViewBag.HideEmpty = false;
            return View();
        }


        [Route("TariscopeViews/Details/Read/{Count:int}")]
        [HttpGet]
        public IActionResult ReadView(int Count)
        {
            // A new stack drops any filters from earlier reads, and it is stored before FirstRead
            // because FirstRead loads the stack from the session.
            DetailsFilterStack fs = new DetailsFilterStack();
            HttpContext.Session.Set(FILTERS_STACK_KEY, fs);

            // The requested count becomes the session row limit that FirstRead and ReadPartialView
            // read back.
            HttpContext.Session.SetInt(ROW_LIMIT_KEY, Count);
            bool leftHeadPosition = HttpContext.Session.GetBool(LEFT_HEAD_POSITION_KEY);
            bool hideEmpty = HttpContext.Session.GetBool(HIDE_EMPTY_KEY);
            CallsDetailsModel model = FirstRead(Count, hideEmpty);
            
            // The column set comes from the headers of the first result, and the stack is saved
            // again so that later field, filter and export actions see it.
            fs.Fields = model.Headers;
            HttpContext.Session.Set(FILTERS_STACK_KEY, fs);
            // Filter position, filter count and the search flag (1 or 0) go to the partial view.
            ViewBag.Current = fs.CurrentIndex;
            ViewBag.Count = fs.FiltersCount;
            ViewBag.Search = fs.Search.IsEnabled ? 1 : 0;
            // The left-head flag chooses the partial view: headers down the left side or across
            // the top.
            return PartialView(leftHeadPosition ? "DetailsLeftSideTable" : "DetailsTable", model);
        }

        [Route("TariscopeViews/Details/ReadAfter/{Count:int}")]
        [HttpGet]
        public IActionResult ReadAfterView(int Count)
        {
            // Unlike ReadView, this keeps the stored filter stack, so filters, search and column
            // choices remain after the re-read.
            HttpContext.Session.SetInt(ROW_LIMIT_KEY, Count);
            bool leftHeadPosition = HttpContext.Session.GetBool(LEFT_HEAD_POSITION_KEY);
            bool hideEmpty = HttpContext.Session.GetBool(HIDE_EMPTY_KEY);
            DetailsFilterStack fs = HttpContext.Session.Get<DetailsFilterStack>(FILTERS_STACK_KEY);

            CallsDetailsModel model = FirstRead(Count, hideEmpty);
            // The stored Fields replace the fresh headers, so the user's column selection still
            // applies.
            model.Headers = fs.Fields;
            ViewBag.Current = fs.CurrentIndex;
            ViewBag.Count = fs.FiltersCount;
            ViewBag.Search = fs.Search.IsEnabled ? 1 : 0;
            return PartialView(leftHeadPosition ? "DetailsLeftSideTable" : "DetailsTable", model);
        }

        [Route("TariscopeViews/Details/ReadPartial/{Start:int}/{Count:int}")]
        [HttpPost]
        public IActionResult ReadPartialView(int Start, int Count)
        {
            DetailsFilterStack fs = HttpContext.Session.Get<DetailsFilterStack>(FILTERS_STACK_KEY);
            // The row limit is always taken from the session key and not from the stored stack.
            fs.RowLimit = HttpContext.Session.GetInt(ROW_LIMIT_KEY);
            string tableName = HttpContext.Session.GetStringV(TABLE_NAME_KEY);
            long[] ids = HttpContext.Session.GetLongArr(IDS_KEY);
            bool leftHeadPosition = HttpContext.Session.GetBool(LEFT_HEAD_POSITION_KEY);
            bool hideEmpty = HttpContext.Session.GetBool(HIDE_EMPTY_KEY);

            CallsDetailsModel model;
            List<string> result = new List<string>();
            // Gives each generated header row in left orientation a running index.
            int rowClass = 0;
            // A row limit is enforced only while it is positive and has not been turned off;
            // otherwise the last branch pages freely and reports IsLastRead false.
            if (fs.RowLimit > 0 && !fs.DisabledRowLimit)
            {

                // The page fits inside the limit: with limit 100, Start 80 and Count 20, rows 80
                // to 99 are read.
                if (Start + Count <= fs.RowLimit)
                {
                    model = GetCallsDetailsModel(tableName, ids, fs, Start, Count, hideEmpty);
                    // Left orientation yields one string per field that spans all rows, and top
                    // orientation yields one string per row; no rows means no strings, so StopLoad
                    // becomes true.
                    if (leftHeadPosition && model.Rows.Count > 0)
                    {
                        foreach (var header in fs.Fields)
                        {
                            result.Add(TariscopeViewHelper.GenerateDetailsRowBodyLeftOrientation(header.Key, rowClass++, model.Rows));
                        }
                    }
                    else
                    {
                        foreach (var item in model.Rows)
                        {
                            result.Add(TariscopeViewHelper.GenerateDetailsRowBody(fs.Fields, item));
                        }
                    }
                    return Json(new { IsSuccessfull = true, StopLoad = result.Count == 0, FullStopLoad = false, Body = result, IsLastRead = true, IsError = false });
                }
                // The page crosses the limit, so it is shortened: limit 100, Start 90 and Count 20
                // give Count 10.
                Count = fs.RowLimit - Start;
                // At or past the limit (for example Start 100), nothing is read and the response
                // sets both stop flags together with IsError.
                if (Count <= 0)
                    return Json(new { IsSuccessfull = true, StopLoad = true, FullStopLoad = true, Body = "", IsLastRead = true, IsError = true });
                model = GetCallsDetailsModel(tableName, ids, fs, Start, Count, hideEmpty);
                result = new List<string>();
                if (leftHeadPosition && model.Rows.Count > 0)
                {
                    foreach (var header in fs.Fields)
                    {
                        result.Add(TariscopeViewHelper.GenerateDetailsRowBodyLeftOrientation(header.Key, rowClass++, model.Rows));
                    }
                }
                else
                {
                    foreach (var item in model.Rows)
                    {
                        result.Add(TariscopeViewHelper.GenerateDetailsRowBody(fs.Fields, item));
                    }
                }
                return Json(new { IsSuccessfull = true, StopLoad = result.Count == 0, FullStopLoad = false, Body = result, IsLastRead = true, IsError = false });
            }

            // With no limit in force, GetCallsDetailsModel still caps each page at the row limit,
            // or at 100 when the limit is zero.
            model = GetCallsDetailsModel(tableName, ids, fs, Start, Count, hideEmpty);
            if (leftHeadPosition && model.Rows.Count > 0)
            {
                foreach (var header in fs.Fields)
                {
                    result.Add(TariscopeViewHelper.GenerateDetailsRowBodyLeftOrientation(header.Key, rowClass++, model.Rows));
                }
            }
            else
            {
                foreach (var item in model.Rows)
                {
                    result.Add(TariscopeViewHelper.GenerateDetailsRowBody(fs.Fields, item));
                }
            }
            return Json(new { IsSuccessfull = true, StopLoad = result.Count == 0, FullStopLoad = false, Body = result, IsLastRead = false, IsError = false });
        }


        [Route("TariscopeViews/SupportDetails/{ID:long}")]
        [HttpPost]
        public async Task<IActionResult> IsSupport(long ID)
        {
            // Wraps the manager's answer for the given id in a JSON Result.
            return Json(new { Result = await tariscopeViewsCallsDetailsManager.IsSupportPbx(ID) });
        }

        [Route("TariscopeViews/Details/DisableRowLimit")]
        [HttpPost]
        public IActionResult DisableRowLimit()
        {
            DetailsFilterStack fs = HttpContext.Session.Get<DetailsFilterStack>(FILTERS_STACK_KEY);
            // After this, ReadPartialView takes its unlimited branch for this session.
            fs.DisabledRowLimit = true;
            HttpContext.Session.Set(FILTERS_STACK_KEY, fs);
            return Json(new { Result = true });
        }

        [Route("TariscopeViews/Details/SetHeadTop")]
        [HttpPost]
        public IActionResult SetHeadTop()
        {
            // Layout and empty-value flags take effect on the next read or export, which load them
            // from the session.
            HttpContext.Session.SetBool(LEFT_HEAD_POSITION_KEY, false);
            return Json(new { Result = true });
        }
        [Route("TariscopeViews/Details/SetHeadLeft")]
        [HttpPost]
        public IActionResult SetHeadLeft()
        {
            HttpContext.Session.SetBool(LEFT_HEAD_POSITION_KEY, true);
            return Json(new { Result = true });
        }
        [Route("TariscopeViews/Details/SetShowEmpty")]
        [HttpPost]
        public IActionResult SetShowEmpty()
        {
            HttpContext.Session.SetBool(HIDE_EMPTY_KEY, false);
            return Json(new { Result = true });
        }
        [Route("TariscopeViews/Details/SetHideEmpty")]
        [HttpPost]
        public IActionResult SetHideEmpty()
        {
            HttpContext.Session.SetBool(HIDE_EMPTY_KEY, true);
            return Json(new { Result = true });
        }



        [Route("TariscopeViews/Details/GetFields")]
        [HttpGet]
        public IActionResult GetFields()
        {
            DetailsFilterStack fs = HttpContext.Session.Get<DetailsFilterStack>(FILTERS_STACK_KEY);
            // Shows the column map held in the stored filter stack for the field picker.
            return PartialView("SelectFieldsTable", fs.Fields);
        }


        [Route("TariscopeViews/Details/SetFields")]
        [HttpPost]
        public IActionResult SetFields(string Fields)
        {
            DetailsFilterStack fs = HttpContext.Session.Get<DetailsFilterStack>(FILTERS_STACK_KEY);
            // All fields are turned off first, so only the names in the comma-separated list end
            // up enabled; for example, "A,B" enables A and B.
            fs.DisableAllFields();
            string[] ArrFields = Fields.Split(',');
            foreach (var field in ArrFields)
            {
                fs.Fields[field] = true;
            }
            HttpContext.Session.Set(FILTERS_STACK_KEY, fs);
            return Json(new { Result = true });
        }


        [Route("TariscopeViews/Details/AddEqualFilter")]
        [HttpPost]
        public IActionResult AddEqualFilter(string FieldName, string FieldValue)
        {
            DetailsFilterStack fs = HttpContext.Session.Get<DetailsFilterStack>(FILTERS_STACK_KEY);
            // A name is rejected only when both Fields and FieldName are non-null and the name is
            // not a known field.
            if (fs.Fields != null && FieldName != null && !fs.Fields.ContainsKey(FieldName))
                return Json(new { Result = false });
            // Builds a condition such as (Name='O''Brien') by doubling single quotes in the value;
            // a null value gives an empty literal.
            fs.Add($"({FieldName}='{FieldValue?.Replace("'", "''")}')");
            HttpContext.Session.Set(FILTERS_STACK_KEY, fs);
            return Json(new { Result = true });
        }

        [Route("TariscopeViews/Details/AddNotEqualFilter")]
        [HttpPost]
        public IActionResult AddNotEqualFilter(string FieldName, string FieldValue)
        {
            DetailsFilterStack fs = HttpContext.Session.Get<DetailsFilterStack>(FILTERS_STACK_KEY);
            if (fs.Fields != null && FieldName != null && !fs.Fields.ContainsKey(FieldName))
                return Json(new { Result = false });
            // Same as AddEqualFilter, but the condition uses <>.
            fs.Add($"({FieldName}<>'{FieldValue?.Replace("'", "''")}')");
            HttpContext.Session.Set(FILTERS_STACK_KEY, fs);
            return Json(new { Result = true });
        }

        [Route("TariscopeViews/Details/ClearFilter")]
        [HttpPost]
        public IActionResult ClearFilter()
        {
            DetailsFilterStack fs = HttpContext.Session.Get<DetailsFilterStack>(FILTERS_STACK_KEY);
            // Clear, Next and Prev change the stack's current filter, which the next non-search
            // read passes to OpenDetails.
            fs.Clear();
            HttpContext.Session.Set(FILTERS_STACK_KEY, fs);
            return Json(new { Result = true });
        }

        [Route("TariscopeViews/Details/NextFilter")]
        [HttpPost]
        public IActionResult NextFilter()
        {
            DetailsFilterStack fs = HttpContext.Session.Get<DetailsFilterStack>(FILTERS_STACK_KEY);
            fs.Next();
            HttpContext.Session.Set(FILTERS_STACK_KEY, fs);
            return Json(new { Result = true });
        }

        [Route("TariscopeViews/Details/PrevFilter")]
        [HttpPost]
        public IActionResult PrevFilter()
        {
            DetailsFilterStack fs = HttpContext.Session.Get<DetailsFilterStack>(FILTERS_STACK_KEY);
            fs.Prev();
            HttpContext.Session.Set(FILTERS_STACK_KEY, fs);
            return Json(new { Result = true });
        }
        [Route("TariscopeViews/Details/Search")]
        [HttpPost]
        public IActionResult Search(string SearchParam, string ColumnName, int Source, bool Full, bool Reg)
        {
            DetailsFilterStack fs = HttpContext.Session.Get<DetailsFilterStack>(FILTERS_STACK_KEY);
            // Source 0 limits the search to ColumnName, and any other Source passes an empty
            // column name.
            fs.SetSettings(SearchParam, Source == 0 ? ColumnName : "", Full, Reg);
            HttpContext.Session.Set(FILTERS_STACK_KEY, fs);
            return Json(new { Result = true });
        }
        [Route("TariscopeViews/Details/ResetSearch")]
        [HttpPost]
        public IActionResult ResetSearch()
        {
            DetailsFilterStack fs = HttpContext.Session.Get<DetailsFilterStack>(FILTERS_STACK_KEY);
            // Clearing the search makes reads go back to OpenDetails with the current filter.
            fs.ClearSearch();
            HttpContext.Session.Set(FILTERS_STACK_KEY, fs);
            return Json(new { Result = true });
        }


        [Route("TariscopeViews/Details/Export")]
        [HttpPost]
        public async Task<IActionResult> Export(string type, int count)
        {
            try
            {
                TariscopeExportFileManager ManagerExport = new TariscopeExportFileManager();
                // The handler sets ExportSuccess while Save runs, and that value is returned as
                // Result.
                ManagerExport.ExportResult += ManagerExportResult;
                bool leftHeadPosition = HttpContext.Session.GetBool(LEFT_HEAD_POSITION_KEY);
                bool hideEmpty = HttpContext.Session.GetBool(HIDE_EMPTY_KEY);
                DetailsFilterStack fs = HttpContext.Session.Get<DetailsFilterStack>(FILTERS_STACK_KEY);
                string tableName = HttpContext.Session.GetStringV(TABLE_NAME_KEY);
                long[] ids = HttpContext.Session.GetLongArr(IDS_KEY);
                tariscopeViewsCallsDetailsManager.IsTop = !leftHeadPosition;
                // Passing WithRowLimit false makes the effective count exactly count, so the
                // export ignores the session row limit.
                tariscopeViewsCallsDetailsManager.ForExport = GetCallsDetailsModel(tableName, ids, fs, 0, count, hideEmpty, false).ForExport(!leftHeadPosition);
                string ExportFilePath = TempPathManager.GetTempFileName(type);

                switch (type)
                {
                    case "html":
                        tariscopeViewsCallsDetailsManager.Format = ExportTo.Html;
                        break;
                    case "csv":
                        // CSV output gets a .txt suffix added to the temp path; an unknown type
                        // falls through to Excel.
                        ExportFilePath += ".txt";
                        tariscopeViewsCallsDetailsManager.Format = ExportTo.Csv;
                        break;
                    case "pdf":
                        tariscopeViewsCallsDetailsManager.Format = ExportTo.Pdf;
                        break;
                    case "xlsx":
                    default:
                        tariscopeViewsCallsDetailsManager.Format = ExportTo.Excel;
                        break;
                }
                await ManagerExport.Save(tariscopeViewsCallsDetailsManager.Format, tariscopeViewsCallsDetailsManager, ExportFilePath);
                // The path is recorded so that DownloadExport serves only files that this session
                // exported.
                List<string> exportFiles = HttpContext.Session.Get<List<string>>(EXPORT_FILES_KEY) ?? new List<string>();
                exportFiles.Add(ExportFilePath);
                HttpContext.Session.Set(EXPORT_FILES_KEY, exportFiles);
                LogHelper.WriteStatus(User, this, "Export call detailes to " + type + ".");
                return Json(new { Result = ExportSuccess, ExportPath = ExportFilePath });
            }
            catch (Exception ex)
            {
                // Any failure during export is reported as JSON with the exception message and
                // stack trace, not thrown.
                return Json(new { Result = false, ExportMassage = ex.Message, StackTrace = ex.StackTrace });
            }
        }

        [Route("TariscopeViews/Details/DownloadExport")]
        [HttpGet]
        public FileResult DownloadExport(string file, string type, string filename = "Export_call_details")
        {
            if (!string.IsNullOrWhiteSpace(file))
            {
                List<string> exportFiles = HttpContext.Session.Get<List<string>>(EXPORT_FILES_KEY);
                // A path that is not in this session's export list returns null and no file.
                if (exportFiles == null || !exportFiles.Contains(file))
                    return null;
                // The path is removed from the list before it is read, so each export can be
                // downloaded once; the file is then deleted from disk.
                exportFiles.Remove(file);
                HttpContext.Session.Set(EXPORT_FILES_KEY, exportFiles);
                byte[] bytes = System.IO.File.ReadAllBytes(file);
                if (System.IO.File.Exists(file))
                {
                    System.IO.File.Delete(file);
                }
                // The download name appends year, month, day, hour, minute and second without
                // zero-padding, so month 3 and day 4 become "34".
                return File(bytes, "application/octet-stream", $"{filename}_{DateTime.Now.Year}{DateTime.Now.Month}{DateTime.Now.Day}{ DateTime.Now.Hour}{DateTime.Now.Minute}{DateTime.Now.Second}.{type}");
            }
            return null;
        }

        [NonAction]
        private void ManagerExportResult(object sender, ExportResultEventArgs e)
        {
            // Handler for the export manager's result event; it keeps the success flag for Export
            // to return.
            ExportSuccess = e.Successful;
        }


        /// <summary>
        /// Stays false until an export result event sets it.
        /// </summary>
        private bool ExportSuccess;

        [NonAction]
        private CallsDetailsModel FirstRead(int Count, bool Hide)
        {
            // Copies the session row limit into the stored stack and saves it, then caps the first
            // page: limit 50 with Count 200 reads 50 rows, and a limit of 0 means no cap here.
            DetailsFilterStack fs = HttpContext.Session.Get<DetailsFilterStack>(FILTERS_STACK_KEY);
            fs.RowLimit = HttpContext.Session.GetInt(ROW_LIMIT_KEY);
            HttpContext.Session.Set(FILTERS_STACK_KEY, fs);
            string tableName = HttpContext.Session.GetStringV(TABLE_NAME_KEY);
            long[] ids = HttpContext.Session.GetLongArr(IDS_KEY);
            if (fs.RowLimit != 0 && Count > fs.RowLimit)
                Count = fs.RowLimit;

            return GetCallsDetailsModel(tableName, ids, fs, 0, Count, Hide);
        }

        [NonAction]
        private CallsDetailsModel GetCallsDetailsModel(string TableName, long[] Ids, DetailsFilterStack fs, int Start, int Count, bool HideEmpty, bool WithRowLimit = true)
        {
            // The rows requested are the smaller of the row limit and Count, and a zero limit
            // counts as 100, so limit 0 with Count 500 reads 100; with WithRowLimit false the
            // result is exactly Count.
            int rowLimit = fs.RowLimit;
            rowLimit = rowLimit == 0 ? 100 : rowLimit;
            if (!WithRowLimit)
            {
                rowLimit = Count;
            }
            // An active search passes the whole stack to the search variant; otherwise only the
            // current filter is used.
            if (fs.Search.IsEnabled)
            {
                return tariscopeViewsCallsDetailsManager.OpenDetailsPlusSearch(TableName, Ids, fs, Start, rowLimit < Count ? rowLimit : Count, HideEmpty);
            }
            else
            {
                return tariscopeViewsCallsDetailsManager.OpenDetails(TableName, Ids, fs.CurrentFilter, Start, rowLimit < Count ? rowLimit : Count, HideEmpty);
            }
        }
    }
}
