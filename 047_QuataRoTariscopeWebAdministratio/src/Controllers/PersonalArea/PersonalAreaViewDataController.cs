/*
 * Serves the personal-area statistics pages for calls, group calls and IP traffic. Each user's
 * working view state (filter history, chosen fields, sorting, grouping and row limit) is kept in a
 * FiltersStack stored in the session under one key. The entry actions store a fresh stack and
 * render the Index page, and every later Read, paging, export and field action loads the stack
 * that an entry action or an earlier request stored. The Read_* actions change one part of the
 * stack, write it back and re-query through GetDisplayViewModel. GetDisplayViewModel passes
 * GetFilter's SQL-style condition, always led by a clause scoped to the user or their supervised
 * departments, to PersonalAreaViewsManager.Read. Export writes the current result to a temp file
 * whose path is kept in the session, and DownloadExport serves only that exact path.
 */
using Microsoft.AspNetCore.Http;
using Microsoft.AspNetCore.Mvc;
using QuataRo.Shared.DataSources;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Controllers.Base;
using QuataRo.Tariscope.WebAdministration.Export;
using QuataRo.Tariscope.WebAdministration.Helpers;
using QuataRo.Tariscope.WebAdministration.Managers;
using QuataRo.Tariscope.WebAdministration.Managers.Managers;
using QuataRo.Tariscope.WebAdministration.Managers.Managers.PersonalArea;
using QuataRo.Tariscope.WebAdministration.Models;
using QuataRo.Tariscope.WebAdministration.Models.PersonalArea;
using QuataRo.Tariscope.WebAdministration.Resources;
using QuataRo.Tariscope.WebAdministration.Services;
using QuataRo.Tariscope.WebAdministration.Settings;
using QuataRo.Tariscope.WebAdministration.TariscopeViews;
using QuataRo.Tariscope.WebAdministration.TariscopeViews.Managers;
using QuataRo.Tariscope.WebAdministration.TariscopeViews.Models;
using ViewTypeModel = QuataRo.Tariscope.WebAdministration.TariscopeViews.Models.ViewTypeModel;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Threading.Tasks;

namespace QuataRo.Tariscope.WebAdministration.Controllers.PersonalArea
{
    /// <summary>
    /// Controller for the personal-area statistic routes. Most private helpers follow the same
    /// steps: build a ViewModel for the signed-in user, load the stack, change it, save it back and
    /// re-read the view for the data-table partial.
    /// </summary>
    public class PersonalAreaViewDataController : BasePersonalAreaController
    {
        #region Private Constants
        /// <summary>
        /// Session key for the per-user FiltersStack. MyCalls, GroupCalls and IPTraffic overwrite
        /// it with a fresh stack, and all other actions load and update the stack under this key.
        /// </summary>
        private const string FILTERS_STACK_KEY = "TariscopePersonalAreaViewDataFiltersStack";
        /// <summary>
        /// Session key for the path of the last export file. Export sets it, and DownloadExport
        /// serves a file only when the requested path equals the stored one.
        /// </summary>
        private const string EXPORT_FILE_KEY = "TariscopePersonalAreaViewDataExportFile";
        #endregion

        #region Private Fields
        private readonly PersonalAreaViewsManager personalAreaViewsManager;
        private readonly PersonalAreaViewDataManager personalAreaViewDataManager;
        private readonly CategoriesManager categoriesManager;
        private readonly AbonentUsersManager abonentUsersManager;
        private readonly CallsManager callsManager;
        private readonly AbonentsDirectoryManager abonentsDirectoryManager;

        /// <summary>
        /// Set by ManagerExportResult when the export manager raises ExportResult during Save, then
        /// returned as the success flag in Export's JSON reply.
        /// </summary>
        private bool ExportSuccess;
        #endregion

        #region Public Constructors
        public PersonalAreaViewDataController(
            PersonalAreaViewsManager personalAreaViewsManager,
            PersonalAreaViewDataManager personalAreaViewDataManager,
            CategoriesManager categoriesManager,
            AbonentUsersManager abonentUsersManager,
            CallsManager callsManager,
            AbonentsDirectoryManager abonentsDirectoryManager,
            IHttpContextAccessor contextAccessor) : base(contextAccessor)
        {
            // Dependencies arrive through the constructor; contextAccessor is only passed on to
            // the base class.
            this.personalAreaViewsManager = personalAreaViewsManager;
            this.personalAreaViewDataManager = personalAreaViewDataManager;
            this.categoriesManager = categoriesManager;
            this.abonentUsersManager = abonentUsersManager;
            this.callsManager = callsManager;
            this.abonentsDirectoryManager = abonentsDirectoryManager;
        }
        #endregion

        #region Public Methods
        /// <summary>
        /// Entry page for the user's own calls. It starts a fresh FiltersStack holding only the
        /// default row limit (GetRowLimit with no view), then renders Index with the view name
        /// "calls", which GetFilter maps to the user's abonent ID.
        /// </summary>
        [Route("PersonalArea/Statistic/MyCalls")]
        [NotFound("EnableCalls")]
        public IActionResult MyCalls()
        {
            ViewBag.Title = Resource.MyCalls;
            HttpContext.Session.Set(FILTERS_STACK_KEY,
                new FiltersStack
                {
                    RowLimit = personalAreaViewsManager.GetRowLimit(null),
                });
            // Only categories with Type 1 whose ID is listed in
            // PASettings.Instance.AllowedCategories are offered. GroupCalls and IPTraffic repeat
            // the same selection.
            ViewBag.Categories = categoriesManager.LoadAllCategories()
                .Where(x => x.Type == 1 && PASettings.Instance.AllowedCategories.Contains(x.ID)).Select(x => x);
            ViewBag.IsMy = true;
            return View("Index", new ViewModel() { ViewType = ViewTypeModel.Calls, Name = "calls" });
        }

        [Route("PersonalArea/Statistic/GroupCalls")]
        [NotFound("EnableGroupCalls")]
        public IActionResult GroupCalls()
        {
            // These are the groups the user supervises, keyed by group ID. An empty result returns
            // a separate view before anything is written to the session, so the previous stack
            // stays as it was.
            Dictionary<int, string> subordinate = abonentUsersManager.GetSubordinateGroups(User.ID);
            if (subordinate.Count == 0)
            {
                return View("NoAvailableGroups");
            }

            ViewBag.Groups = subordinate;
            ViewBag.Title = Resource.GroupCalls;
            HttpContext.Session.Set(FILTERS_STACK_KEY,
                new FiltersStack
                {
                    RowLimit = personalAreaViewsManager.GetRowLimit(null),
                });
            ViewBag.Categories = categoriesManager.LoadAllCategories()
                .Where(x => x.Type == 1 && PASettings.Instance.AllowedCategories.Contains(x.ID)).Select(x => x);
            ViewBag.IsMy = false;
            // The name "group_calls" makes GetFilter scope reads to the subdepartments of the
            // supervised groups. FirstUpdateCategory uses it to choose per-call category updates.
            return View("Index", new ViewModel() { ViewType = ViewTypeModel.Calls, Name = "group_calls" });
        }

        /// <summary>
        /// Entry page for IP traffic. Its view name "traffic" has no case of its own in GetFilter,
        /// so reads fall to the default branch and are scoped to the user's abonent ID, as for
        /// "calls".
        /// </summary>
        [Route("PersonalArea/Statistic/IPTraffic")]
        [NotFound("EnableIPTraffic")]
        public IActionResult IPTraffic()
        {
            ViewBag.Title = Resource.ViewIPTrafficType;
            HttpContext.Session.Set(FILTERS_STACK_KEY,
                new FiltersStack
                {
                    RowLimit = personalAreaViewsManager.GetRowLimit(null),
                });
            ViewBag.Categories = categoriesManager.LoadAllCategories()
                .Where(x => x.Type == 1 && PASettings.Instance.AllowedCategories.Contains(x.ID)).Select(x => x);
            ViewBag.IsMy = true;
            return View("Index", new ViewModel() { ViewType = ViewTypeModel.IPTraffic, Name = "traffic" });
        }

        /// <summary>
        /// First load of a view's table. FirstRead caps Count by the row limits, seeds the stack
        /// from the view's saved settings and returns the data rendered by the table partial.
        /// </summary>
        [Route("PersonalArea/Statistic/Read")]
        [HttpGet]
        public IActionResult ReadView(string Name, ViewTypeModel Type, int Count)
        {
            return PartialView("~/Views/TariscopeViews/ViewsDataTable.cshtml", FirstRead(Name, Type, Count));
        }

        /// <summary>
        /// Paging endpoint. It reads Count rows from Start with the session's filters and returns
        /// them as HTML row strings built by TariscopeViewHelper.GenerateRowBody. The flags tell
        /// the client that paging has ended (end) or that the row limit was reached (limit).
        /// </summary>
        [Route("PersonalArea/Statistic/ReadPartial")]
        [HttpPost]
        public IActionResult ReadPartialView(string Name, ViewTypeModel Type, int Start, int Count)
        {
            FiltersStack fs = HttpContext.Session.Get<FiltersStack>(FILTERS_STACK_KEY);
            ViewBag.Current = fs.CurrentIndex;
            ViewBag.Count = fs.FiltersCount;

            ViewModel vm = new ViewModel
            {
                Name = Name,
                ViewType = Type,
                OwnerName = User.Email,
            };
            DisplayViewModel tmp;
            // With a limit set and not disabled, the window is trimmed so reading never passes
            // fs.RowLimit. With RowLimit 500, Start 450 and Count 100, Count becomes 50 and end is
            // true. With Start 500, Count becomes 0 and the reply has nodata, end and limit set
            // without any read.
            if (fs.RowLimit > 0 && !fs.DisabledRowLimit)
            {
                List<string> output;
                // The whole window fits under the limit, so it is read as requested and end stays
                // false.
                if (Start + Count <= fs.RowLimit)
                {
                    tmp = GetDisplayViewModel(vm, fs, Start, Count);
                    output = new List<string>();
                    foreach (var row in tmp.Rows)
                    {
                        output.Add(TariscopeViewHelper.GenerateRowBody(tmp.RowsID, tmp.RowsType, row, tmp.ExtraHide));
                    }
                    return Json(new { success = true, nodata = output.Count == 0, message = output, end = false, limit = false });
                }
                else
                {
                    // Rows left before the limit are counted here; zero or fewer means the limit
                    // has already been reached.
                    Count = fs.RowLimit - Start;
                    if (Count <= 0) { return Json(new { success = true, nodata = true, message = "", end = true, limit = true }); }

                    tmp = GetDisplayViewModel(vm, fs, Start, Count);
                    output = new List<string>();
                    foreach (var row in tmp.Rows)
                    {
                        output.Add(TariscopeViewHelper.GenerateRowBody(tmp.RowsID, tmp.RowsType, row, tmp.ExtraHide));
                    }
                    return Json(new { success = true, nodata = output.Count == 0, message = output, end = true, limit = false });
                }
            }
            // This path runs when RowLimit is 0 or less, or when DisableRowLimit has turned the
            // limit off. The requested window is read unchanged, and end is never set here.
            tmp = GetDisplayViewModel(vm, fs, Start, Count);
            var outputRaw = new List<string>();
            foreach (var row in tmp.Rows)
            {
                outputRaw.Add(TariscopeViewHelper.GenerateRowBody(tmp.RowsID, tmp.RowsType, row, tmp.ExtraHide));
            }
            return Json(new { success = true, nodata = outputRaw.Count == 0, message = outputRaw, end = false, limit = false });
        }

        /// <summary>
        /// Exports the whole current result of the named view to a temp file and replies with the
        /// export flag and path. No start or count is passed, so all rows are read, using the
        /// stack's filter and chosen fields.
        /// </summary>
        [Route("PersonalArea/Statistic/ExportData")]
        [HttpPost]
        public async Task<IActionResult> Export(string ExportType, string Name, ViewTypeModel ViewType,
            [FromQuery]ViewGlobalFilter gf)
        {
            try
            {
                FiltersStack fs = HttpContext.Session.Get<FiltersStack>(FILTERS_STACK_KEY);
                // ReplaceIdsToNames turns coded columns into localized text before the rows go to
                // the export manager through DataFroExport. An empty field list is passed as null
                // rather than as an empty list.
                personalAreaViewDataManager.DataFroExport = ReplaceIdsToNames(
                    personalAreaViewsManager.Read(new ViewModel() { Name = Name, ViewType = ViewType, OwnerName = User.Email },
                        GetFilter(new ViewModel() { Name = Name }, fs), fs.Fields.Count == 0 ? null : fs.Fields, null, null, null, null));
                TariscopeExportFileManager manager = new TariscopeExportFileManager();
                // The handler is attached before Save so that the result event raised during
                // saving reaches ExportSuccess.
                manager.ExportResult += ManagerExportResult;
                String ExportFilePath = TempPathManager.GetTempFileName(ExportType);
                // Any type other than html, csv or pdf, including xlsx, falls through to Excel.
                // Only csv changes the path, appending ".txt" to the name from TempPathManager.
                switch (ExportType)
                {
                    case "html":
                        personalAreaViewDataManager.Format = ExportTo.Html;
                        break;
                    case "csv":
                        ExportFilePath += ".txt";
                        personalAreaViewDataManager.Format = ExportTo.Csv;
                        break;
                    case "pdf":
                        personalAreaViewDataManager.Format = ExportTo.Pdf;
                        break;
                    case "xlsx":
                    default:
                        personalAreaViewDataManager.Format = ExportTo.Excel;
                        break;
                }
                // Save receives the chosen format together with personalAreaViewDataManager, whose
                // DataFroExport and Format were filled above, so both must be set before this
                // call.
                await manager.Save(personalAreaViewDataManager.Format, personalAreaViewDataManager, ExportFilePath);
                LogHelper.WriteStatus(User, this, $"Export the opened view - '{Name}' to {ExportType}");
                // DownloadExport later compares against this stored path, so a download succeeds
                // only for the path returned in this reply.
                HttpContext.Session.SetString(EXPORT_FILE_KEY, ExportFilePath);
                return Json(new { success = ExportSuccess, file = ExportFilePath });
            }
            catch (Exception exc)
            {
                // Any failure is reported as JSON with success false, plus the exception message
                // and stack trace, rather than as an error status.
                return Json(new { success = false, error = exc.Message, trace = exc.StackTrace });
            }
        }

        /// <summary>
        /// Adds an equality condition on one field (FieldName = value) to the filter stack and
        /// re-reads from the first row.
        /// </summary>
        [Route("PersonalArea/Statistic/Read_FQ")]
        [HttpGet]
        public IActionResult ReadViewFQ(string Name, ViewTypeModel Type, string FieldName, string FieldValue, string FieldType, int Count)
        {
            return PartialView("~/Views/TariscopeViews/ViewsDataTable.cshtml", FirstReadFilter(Name, Type, FieldName, FieldValue, FieldType, Count, "="));
        }

        /// <summary>
        /// Works like Read_FQ, but the added condition uses &lt;&gt; so the matching rows are
        /// excluded.
        /// </summary>
        [Route("PersonalArea/Statistic/Read_NFQ")]
        [HttpGet]
        public IActionResult ReadViewNFQ(string Name, ViewTypeModel Type, string FieldName, string FieldValue, string FieldType, int Count)
        {
            return PartialView("~/Views/TariscopeViews/ViewsDataTable.cshtml", FirstReadFilter(Name, Type, FieldName, FieldValue, FieldType, Count, "<>"));
        }

        /// <summary>
        /// Moves back in the filter stack with FiltersStack.Prev and re-reads. Read_Next and
        /// Read_Clear use the same helper, with the Next and Clear flags.
        /// </summary>
        [Route("PersonalArea/Statistic/Read_Prev")]
        [HttpGet]
        public IActionResult ReadViewPrev(string Name, ViewTypeModel Type, int Count)
        {
            return PartialView("~/Views/TariscopeViews/ViewsDataTable.cshtml", FirstReadFilterMoving(Name, Type, Count, false));
        }

        [Route("PersonalArea/Statistic/Read_Next")]
        [HttpGet]
        public IActionResult ReadViewNext(string Name, ViewTypeModel Type, int Count)
        {
            return PartialView("~/Views/TariscopeViews/ViewsDataTable.cshtml", FirstReadFilterMoving(Name, Type, Count, true));
        }

        [Route("PersonalArea/Statistic/Read_Clear")]
        [HttpGet]
        public IActionResult ReadViewClear(string Name, ViewTypeModel Type, int Count)
        {
            return PartialView("~/Views/TariscopeViews/ViewsDataTable.cshtml", FirstReadFilterMoving(Name, Type, Count, true, true));
        }

        /// <summary>
        /// Adds a sort on FieldName in direction IsAsc, or replaces the existing one, then re-reads
        /// from the first row.
        /// </summary>
        [Route("PersonalArea/Statistic/Read_Sort")]
        [HttpGet]
        public IActionResult ReadViewSort(string Name, ViewTypeModel Type, string FieldName, bool IsAsc, int Count)
        {
            return PartialView("~/Views/TariscopeViews/ViewsDataTable.cshtml", FirstReadSort(Name, Type, FieldName, IsAsc, Count));
        }

        /// <summary>
        /// Removes only FieldName from the sorting. IsAsc is passed as true but is not used when
        /// DeleteSelected is set.
        /// </summary>
        [Route("PersonalArea/Statistic/Read_UnSortSelected")]
        [HttpGet]
        public IActionResult ReadViewUnSortselected(string Name, ViewTypeModel Type, string FieldName, int Count)
        {
            return PartialView("~/Views/TariscopeViews/ViewsDataTable.cshtml", FirstReadSort(Name, Type, FieldName, true, Count, true));
        }

        /// <summary>
        /// Clears all sorting. FieldName is null because DeleteAll skips every branch that reads
        /// it.
        /// </summary>
        [Route("PersonalArea/Statistic/Read_UnSort")]
        [HttpGet]
        public IActionResult ReadViewUnSort(string Name, ViewTypeModel Type, int Count)
        {
            return PartialView("~/Views/TariscopeViews/ViewsDataTable.cshtml", FirstReadSort(Name, Type, null, true, Count, true, true));
        }

        [Route("PersonalArea/Statistic/DownloadExportData")]
        [HttpGet]
        public FileResult DownloadExport(string file, string type)
        {
            // The file is served only when the requested path equals the one Export stored in the
            // session. The bytes are read into memory first so the temp file can be deleted before
            // the response is built.
            if (!string.IsNullOrWhiteSpace(file) && file == HttpContext.Session.GetString(EXPORT_FILE_KEY))
            {
                byte[] content = System.IO.File.ReadAllBytes(file);
                if (System.IO.File.Exists(file))
                {
                    System.IO.File.Delete(file);
                }
                LogHelper.WriteStatus(User, this, $"Export view with calls (or traffic)");
                // The download name is built from the parts of the current local time without zero
                // padding, so month 3 and day 5 print as 3 and 5. It ends with the caller-supplied
                // type as the extension.
                return File(content, "application/octet-stream",
                    String.Format("Export_view_data_{0}{1}{2}{3}{4}{5}.{6}",
                        DateTime.Now.Year, DateTime.Now.Month, DateTime.Now.Day, DateTime.Now.Hour, DateTime.Now.Minute, DateTime.Now.Second, type));
            }
            else
            {
                // A path that does not match the session value yields a null result.
                return null;
            }
        }

        /// <summary>
        /// Sets the group function GroupType for FieldName, replacing any earlier one, and
        /// re-reads.
        /// </summary>
        [Route("PersonalArea/Statistic/Read_Group")]
        [HttpGet]
        public IActionResult ReadViewGroup(string Name, ViewTypeModel Type, string FieldName, GroupFunction GroupType, int Count)
        {
            return PartialView("~/Views/TariscopeViews/ViewsDataTable.cshtml", FirstReadGroup(Name, Type, FieldName, GroupType, Count));
        }

        [Route("PersonalArea/Statistic/Read_UnGroup")]
        [HttpGet]
        public IActionResult ReadViewUnGroup(string Name, ViewTypeModel Type, int Count)
        {
            // default(GroupFunction) only fills the parameter; with DeleteAll set, the helper
            // clears all grouping without reading it.
            return PartialView("~/Views/TariscopeViews/ViewsDataTable.cshtml", FirstReadGroup(Name, Type, null, default, Count, true));
        }

        /// <summary>
        /// Filters the view to calls where either number is in the comma-separated list numbersStr.
        /// </summary>
        [Route("PersonalArea/Statistic/Read_Numbers")]
        [HttpGet]
        public IActionResult ReadViewNumbers(string Name, ViewTypeModel Type, int Count, string numbersStr)
        {
            return PartialView("~/Views/TariscopeViews/ViewsDataTable.cshtml", FirstReadNumbers(Name, Type, numbersStr, Count));
        }

        /// <summary>
        /// Applies the period and department choice from the query-bound ViewGlobalFilter as a new
        /// filter and re-reads.
        /// </summary>
        [Route("PersonalArea/Statistic/Read_Date")]
        [HttpGet]
        public IActionResult ReadViewDateFilter(string Name, ViewTypeModel Type, int Count, [FromQuery]ViewGlobalFilter gf)
        {
            return PartialView("~/Views/TariscopeViews/ViewsDataTable.cshtml", FirstReadDateFilter(gf, Name, Type, Count));
        }

        /// <summary>
        /// Builds the field-chooser list. Fields already chosen in the stack come first, in the
        /// stack's order and marked visible, followed by the view's remaining fields marked hidden.
        /// </summary>
        [Route("PersonalArea/Statistic/GetFields")]
        [HttpGet]
        public IActionResult GetFields(string Name, ViewTypeModel Type)
        {
            FiltersStack fs = HttpContext.Session.Get<FiltersStack>(FILTERS_STACK_KEY);
            List<ViewFieldModel> fields = personalAreaViewsManager.GetFileds(new ViewModel() { Name = Name, ViewType = Type, OwnerName = User.Email });
            List<ViewFieldModel> output = new List<ViewFieldModel>();
            // Example: stack fields [NumberB, Cost] and view fields [NumberA, NumberB, Cost] give
            // NumberB and Cost visible, then NumberA hidden. A stack name the view no longer has
            // is skipped. Removing each match from fields keeps it from being added twice.
            foreach (var field in fs.Fields)
            {
                var viewField = fields.FirstOrDefault(x => x.Name == field);
                if (viewField != null)
                {
                    viewField.Visible = true;
                    output.Add(viewField);
                    fields.Remove(viewField);
                }
            }
            if (fields.Count > 0) { foreach (var field in fields) { field.Visible = false; output.Add(field); } }
            return PartialView("~/Views/TariscopeViews/SelectFieldsTable.cshtml", output);
        }

        /// <summary>
        /// Replaces the chosen field list with the comma-separated names in Fields, stores the
        /// stack and re-reads the first Count rows with those fields. Sorting and grouping are
        /// passed as null for this read.
        /// </summary>
        [Route("PersonalArea/Statistic/SetFields")]
        [HttpGet]
        public IActionResult SetFields(string Name, ViewTypeModel Type, string Fields, int Count)
        {
            ViewModel vm = new ViewModel
            {
                Name = Name,
                ViewType = Type,
                OwnerName = User.Email
            };
            FiltersStack fs = HttpContext.Session.Get<FiltersStack>(FILTERS_STACK_KEY);
            fs.Fields.Clear();
            // Names are split on commas and used exactly as given, without trimming or checking
            // them against the view's fields.
            fs.Fields.AddRange(Fields.Split(','));
            HttpContext.Session.Set(FILTERS_STACK_KEY, fs);

            ViewBag.Current = fs.CurrentIndex;
            ViewBag.Count = fs.FiltersCount;

            return PartialView("~/Views/TariscopeViews/ViewsDataTable.cshtml",
               personalAreaViewsManager.Read(vm, GetFilter(vm, fs), fs.Fields, null, null, null, Count));
        }

        /// <summary>
        /// Changes the category of the selected calls, where IDs is a comma-separated list of call
        /// IDs, and returns the refreshed table.
        /// </summary>
        [HttpGet]
        [NotFound("IsAllowToUpdateCategories")]
        [Route("PersonalArea/Statistic/UpdateCategory")]
        public IActionResult ViewUpdateCategory(string Name, ViewTypeModel Type, string IDs, int Count, int CategoryID)
        {
            // CategoryID -2 is replaced by the ID returned by GetFraudCategory(false), or by 1
            // when that returns null. Any other value is used as sent.
            if (CategoryID == -2)
            {
                Category fraudCategory = categoriesManager.GetFraudCategory(false);
                CategoryID = fraudCategory == null ? 1 : fraudCategory.ID;
            }

            LogHelper.WriteStatus(User, this, $"Updated the calls' category to {CategoryID}");
            return PartialView("~/Views/TariscopeViews/ViewsDataTable.cshtml",
                FirstUpdateCategory(Name, Type, IDs, Count, CategoryID));
        }

        /// <summary>
        /// Turns off row-limit trimming for later paging: ReadPartialView checks DisabledRowLimit
        /// before applying fs.RowLimit. The flag stays in the session until an entry page stores a
        /// new stack.
        /// </summary>
        [Route("PersonalArea/Statistic/DisableRowLimit")]
        [HttpPost]
        public IActionResult DisableRowLimit()
        {
            FiltersStack fs = HttpContext.Session.Get<FiltersStack>(FILTERS_STACK_KEY);
            fs.DisabledRowLimit = true;
            HttpContext.Session.Set(FILTERS_STACK_KEY, fs);
            return Json(new { success = true });
        }

        /// <summary>
        /// Persists the session stack's current state into the view: current filter, row limit,
        /// fields (null when none are chosen), sorting and grouping. Empty dictionaries are passed
        /// when sorting or grouping is null.
        /// </summary>
        [Route("PersonalArea/Statistic/SaveChanges")]
        [HttpPost]
        public IActionResult ViewSaveChanges(string Name, ViewTypeModel Type, [FromQuery]ViewGlobalFilter gf)
        {
            ViewModel vm = new ViewModel { Name = Name, OwnerName = User.Email, ViewType = Type };
            FiltersStack fs = HttpContext.Session.Get<FiltersStack>(FILTERS_STACK_KEY);
            personalAreaViewsManager.Save(vm, fs.CurrentFilter, fs.RowLimit, (fs.Fields == null || fs.Fields.Count == 0) ? null : fs.Fields,
                fs.Sorting ?? new Dictionary<string, bool>(), fs.Grouping ?? new Dictionary<string, GroupFunction>());
            LogHelper.WriteStatus(User, this, $"Save changed for '{vm.OwnerName} {vm.Name}' view.");
            return Json(new { success = true });
        }

        /// <summary>
        /// Lists every abonent in the subdepartments of the user's supervised groups as (ID,
        /// display name, FirstDN) tuples for the number picker table.
        /// </summary>
        [Route("PersonalArea/Statistic/GetGroupNumbers")]
        [HttpGet]
        public IActionResult GetGroupNumbers()
        {
            Dictionary<int, string> subordinate = abonentUsersManager.GetSubordinateGroups(User.ID);

            // Each supervised group is expanded through GetSubdepartments and the results are
            // flattened. A department returned for two groups appears twice, and so do its
            // abonents.
            IEnumerable<int> sub = subordinate
                // List of subgroups of subordinate group
                .SelectMany(x => abonentUsersManager.GetSubdepartments(x.Key));

            List<Tuple<int, string, string>> output = new List<Tuple<int, string, string>>();

            IEnumerable<QuataRo.Tariscope.DAL.Abonent> all = sub
                .SelectMany(x => abonentsDirectoryManager.GetAllAbonentsForDepartment(x));

            foreach (var abonent in all)
            {
                // The display name is FullName unless that is blank. Otherwise the first, second
                // and last names are joined with spaces, and string.Join writes null parts as
                // empty strings.
                output.Add(new Tuple<int, string, string>(abonent.ID,
                    string.IsNullOrWhiteSpace(abonent.FullName) ? string.Join(" ", abonent.FirstName, abonent.SecondName, abonent.LastName) : abonent.FullName,
                    abonent.FirstDN));
            }

            return PartialView("~/Views/TariscopeViews/NumberIPTable.cshtml", output);
        }
        #endregion

        #region Private Methods
        /// <summary>
        /// Initial read of a view. Count is capped first by the stack's row limit, then by the
        /// view's own limit, which becomes 1000 when the view reports 0. With RowLimit 200, Count
        /// 500 and a view limit of 0, the read takes min(1000, 200) = 200 rows from the start. The
        /// read goes through ReadFromFile.
        /// </summary>
        [NonAction]
        private DisplayViewModel FirstRead(string Name, ViewTypeModel Type, int Count)
        {
            ViewModel vm = new ViewModel { Name = Name, OwnerName = User.Email, ViewType = Type };
            FiltersStack fs = HttpContext.Session.Get<FiltersStack>(FILTERS_STACK_KEY);
            if (fs.RowLimit != 0 && Count > fs.RowLimit)
            {
                Count = fs.RowLimit;
            }

            int vmLimit = personalAreaViewsManager.GetRowLimit(vm);
            vmLimit = vmLimit == 0 ? 1000 : vmLimit;
            var readData = personalAreaViewsManager.ReadFromFile(vm, GetFilter(vm, fs), 0, vmLimit < Count ? vmLimit : Count);
            // A filter returned with the data is added to the stack only when it is non-empty, so
            // a view without one leaves the stack unchanged.
            if (!string.IsNullOrEmpty(readData.Filter))
            {
                fs.Add(readData.Filter);
            }
            // Fills any empty fields, sorting and grouping from the view's field settings and
            // writes the stack back, so later reads use the view's saved layout.
            SaveFiltersStack(vm, fs, true, true);
            return readData;
        }

        /// <summary>
        /// Adds a condition of FieldName, then Predicate, then the formatted value, but only when
        /// FieldName is one of the view's fields. An unknown name leaves the stack as is, though it
        /// is still stored and re-read. For FieldType "System.Int32", field Duration and value 60
        /// the condition is Duration=60; for "System.String", field City and value O'Neil it is
        /// City='O''Neil'.
        /// </summary>
        [NonAction]
        private DisplayViewModel FirstReadFilter(string Name, ViewTypeModel Type, string FieldName, string FieldValue, string FieldType, int Count, string Predicate)
        {
            ViewModel vm = new ViewModel { Name = Name, OwnerName = User.Email, ViewType = Type };
            FiltersStack fs = HttpContext.Session.Get<FiltersStack>(FILTERS_STACK_KEY);
            if (personalAreaViewsManager.GetFileds(vm).Any(x => x.Name == FieldName))
            {
                // System.Type.GetType returns null for a type name it cannot resolve, and
                // ConvertValue then falls back to its number-or-quote rule.
                fs.Add(FieldName + Predicate + ConvertValue(System.Type.GetType(FieldType), FieldValue));
            }
            HttpContext.Session.Set(FILTERS_STACK_KEY, fs);

            ViewBag.Current = fs.CurrentIndex;
            ViewBag.Count = fs.FiltersCount;

            return GetDisplayViewModel(vm, fs, 0, Count);
        }

        /// <summary>
        /// Edits the stack's Sorting dictionary, which maps a field name to an ascending flag.
        /// DeleteAll empties it, DeleteSelected removes FieldName if present, and otherwise
        /// FieldName is set to IsAsc. The stack is then saved and the view re-read from row 0.
        /// </summary>
        [NonAction]
        private DisplayViewModel FirstReadSort(string Name, ViewTypeModel Type, string FieldName, bool IsAsc, int Count, bool DeleteSelected = false, bool DeleteAll = false)
        {
            ViewModel vm = new ViewModel { Name = Name, OwnerName = User.Email, ViewType = Type };
            FiltersStack fs = HttpContext.Session.Get<FiltersStack>(FILTERS_STACK_KEY);
            if (DeleteAll) { fs.Sorting.Clear(); }
            else if (DeleteSelected)
            {
                if (fs.Sorting.ContainsKey(FieldName))
                {
                    fs.Sorting.Remove(FieldName);
                }
            }
            else
            {
                // Removing an existing entry before Add avoids the duplicate-key exception
                // Dictionary.Add throws, and lets a field's direction be flipped.
                if (fs.Sorting.ContainsKey(FieldName))
                {
                    fs.Sorting.Remove(FieldName);
                }
                fs.Sorting.Add(FieldName, IsAsc);
            }
            HttpContext.Session.Set(FILTERS_STACK_KEY, fs);

            ViewBag.Current = fs.CurrentIndex;
            ViewBag.Count = fs.FiltersCount;

            return GetDisplayViewModel(vm, fs, 0, Count);
        }

        /// <summary>
        /// Clear takes precedence over Next, and when both flags are false the stack steps back
        /// with Prev. SaveFiltersStack then refills fields, sorting or grouping only where they are
        /// empty, and the table is re-read with whichever filter is now current.
        /// </summary>
        [NonAction]
        private DisplayViewModel FirstReadFilterMoving(string Name, ViewTypeModel Type, int Count, bool Next, bool Clear = false)
        {
            ViewModel vm = new ViewModel { Name = Name, OwnerName = User.Email, ViewType = Type };
            FiltersStack fs = HttpContext.Session.Get<FiltersStack>(FILTERS_STACK_KEY);
            if (Clear) { fs.Clear(); }
            else if (Next) { fs.Next(); }
            else { fs.Prev(); }
            SaveFiltersStack(vm, fs, true, true);

            return GetDisplayViewModel(vm, fs, 0, Count);
        }

        /// <summary>
        /// Follows the same edit pattern as FirstReadSort, applied to the Grouping dictionary
        /// (field name to GroupFunction). There is no single-field removal, only replace or clear
        /// all.
        /// </summary>
        [NonAction]
        private DisplayViewModel FirstReadGroup(string Name, ViewTypeModel Type, string FieldName, GroupFunction GF, int Count, bool DeleteAll = false)
        {
            ViewModel vm = new ViewModel { Name = Name, OwnerName = User.Email, ViewType = Type };
            FiltersStack fs = HttpContext.Session.Get<FiltersStack>(FILTERS_STACK_KEY);
            if (DeleteAll) { fs.Grouping.Clear(); }
            else
            {
                if (fs.Grouping.ContainsKey(FieldName))
                {
                    fs.Grouping.Remove(FieldName);
                }
                fs.Grouping.Add(FieldName, GF);
            }
            HttpContext.Session.Set(FILTERS_STACK_KEY, fs);

            ViewBag.Current = fs.CurrentIndex;
            ViewBag.Count = fs.FiltersCount;

            return GetDisplayViewModel(vm, fs, 0, Count);
        }

        /// <summary>
        /// Builds one condition matching either NumberA or NumberB against the list. The split
        /// drops empty entries, and each entry is a string, so ConvertValue quotes it: "101,,102"
        /// becomes (NumberA in ('101','102') or NumberB in ('101','102')). A null or empty
        /// numbersStr adds nothing.
        /// </summary>
        [NonAction]
        private DisplayViewModel FirstReadNumbers(string Name, ViewTypeModel Type, string numbersStr, int Count)
        {
            ViewModel vm = new ViewModel { Name = Name, OwnerName = User.Email, ViewType = Type };
            FiltersStack fs = HttpContext.Session.Get<FiltersStack>(FILTERS_STACK_KEY);
            if (!string.IsNullOrEmpty(numbersStr))
            {
                string[] numbers = numbersStr.Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries);
                numbersStr = string.Join(",", numbers.Select(x => ConvertValue(x.GetType(), x)));
                fs.Add("(NumberA in ("+ numbersStr +") or NumberB in ("+ numbersStr +"))");
            }
            HttpContext.Session.Set(FILTERS_STACK_KEY, fs);

            ViewBag.Current = fs.CurrentIndex;
            ViewBag.Count = fs.FiltersCount;

            return GetDisplayViewModel(vm, fs, 0, Count);
        }

        /// <summary>
        /// Turns the period in gf into a SQL-style condition through ToSql_IP for IP traffic views
        /// or ToSql_Calls otherwise. It may append a department clause before adding the result to
        /// the stack.
        /// </summary>
        [NonAction]
        private DisplayViewModel FirstReadDateFilter(ViewGlobalFilter gf, string Name, ViewTypeModel Type, int Count)
        {
            ViewModel vm = new ViewModel { Name = Name, OwnerName = User.Email, ViewType = Type };
            FiltersStack fs = HttpContext.Session.Get<FiltersStack>(FILTERS_STACK_KEY);
            string globalFilter = vm.ViewType == ViewTypeModel.IPTraffic
                ? ((CallsViewPeriod)gf.Period).ToSql_IP(gf.Year, gf.Month, gf.GetFrom, gf.GetTo)
                : ((CallsViewPeriod)gf.Period).ToSql_Calls(gf.Year, gf.Month, gf.GetFrom, gf.GetTo);
            // Department -2 or lower adds no department clause. -1 takes the subdepartments of all
            // supervised groups, and any other value is used only if it is one of the user's
            // supervised group keys.
            if (gf.Department > -2)
            {
                Dictionary<int, string> subordinate = abonentUsersManager.GetSubordinateGroups(User.ID);
                List<int> subordinateId = new List<int>();
                if (gf.Department == -1)
                {
                    foreach (var item in subordinate)
                    {
                        subordinateId.AddRange(abonentUsersManager.GetSubdepartments(item.Key));
                    }
                }
                else if (subordinate.ContainsKey(gf.Department))
                {
                    subordinateId.Add(gf.Department);
                }
                // With no matching department the list becomes -1, so the IN list is never empty.
                // For supervised group 5 whose subdepartments are 5 and 7, Department -1 gives
                // (ToDepartmentID IN (5,7) OR FromDepartmentID IN (5,7)).
                string ids = subordinateId.Count > 0 ? string.Join(",", subordinateId.ToArray()) : "-1";
                // AND joins the department clause only when a period condition exists.
                if (!string.IsNullOrEmpty(globalFilter)) { globalFilter += " AND "; }
                globalFilter += "(ToDepartmentID IN (" + ids + ") OR FromDepartmentID IN (" + ids + "))";
            }
            fs.Add(globalFilter);
            SaveFiltersStack(vm, fs, true, true);

            return GetDisplayViewModel(vm, fs, 0, Count);
        }

        /// <summary>
        /// Reads the ID, CallDirection, NumberA, NumberB and CallDateTime of all rows under the
        /// current filter, then handles only the rows whose ID is in IDs. Selected calls outside
        /// the current filter are not touched.
        /// </summary>
        [NonAction]
        private DisplayViewModel FirstUpdateCategory(string Name, ViewTypeModel Type, string IDs, int Count, int Category)
        {
            ViewModel vm = new ViewModel { Name = Name, OwnerName = User.Email, ViewType = Type };
            FiltersStack fs = HttpContext.Session.Get<FiltersStack>(FILTERS_STACK_KEY);
            HttpContext.Session.Set(FILTERS_STACK_KEY, fs);
            ViewBag.Current = fs.CurrentIndex;
            ViewBag.Count = fs.FiltersCount;

            string[] calls = IDs.Split(',');
            List<object[]> rec = personalAreaViewsManager.Read(vm, GetFilter(vm, fs),
                new List<string>() { "ID", "CallDirection", "NumberA", "NumberB", "CallDateTime" }, null, null, null, null, true).Rows;
            List<string> updated = new List<string>();
            foreach (object[] row in rec)
            {
                if (calls.Contains(row[0].ToString()))
                {
                    // Column positions follow the field list above. A CallDirection of 3 takes
                    // NumberB from row[3], and any other value takes NumberA from row[2].
                    string number = Convert.ToInt32(row[1]) == 3 ? row[3].ToString() : row[2].ToString();
                    // For group_calls, when CanModifyCallCategory allows it, only that call's
                    // category is set through CallsManager. Otherwise UpdateCategory is called
                    // with the user, the number and the call's date. The updated list means each
                    // number is sent this way once, so two selected calls from number 555 cause a
                    // single UpdateCategory call, dated by the first row.
                    if (Name == "group_calls" && abonentsDirectoryManager.CanModifyCallCategory(User.ID, row[0].ToString()))
                    {
                        callsManager.SetCallCategory(new List<long> { Convert.ToInt64(row[0]) },
                            Category);
                        updated.Add(number);
                    }
                    else if (!updated.Contains(number))
                    {
                        abonentUsersManager.UpdateCategory(User.ID, number,
                            Category, Convert.ToDateTime(row[4]));
                        updated.Add(number);
                    }
                }
            }
            return GetDisplayViewModel(vm, fs, 0, Count);
        }

        /// <summary>
        /// Fills each empty part of the stack from the view's field settings: visible fields,
        /// fields marked SortedBy with their direction as an ascending flag, and fields whose
        /// Grouping is Grouped. Non-empty parts are kept, so the user's changes survive. The stack
        /// is stored in the session, and its position and filter count are copied to ViewBag for
        /// the table view.
        /// </summary>
        [NonAction]
        private void SaveFiltersStack(ViewModel vm, FiltersStack fs, bool LoadSorting = true, bool LoadGrouping = true)
        {
            // A null stack is replaced so that the fills below have collections to work on.
            if (fs == null) { fs = new FiltersStack(); }
            if (fs.Fields.Count == 0)
            {
                personalAreaViewsManager.GetFileds(vm).ForEach(x => { if (x.Visible) { fs.Fields.Add(x.Name); } });
            }
            if (LoadSorting && fs.Sorting.Count == 0)
            {
                personalAreaViewsManager.GetFileds(vm).ForEach(x => { if (x.SortedBy) { fs.Sorting.Add(x.Name, x.SortedDirection == SortDirection.Asc); } });
            }
            if (LoadGrouping && fs.Grouping.Count == 0)
            {
                personalAreaViewsManager.GetFileds(vm).ForEach(x => { if (x.Grouping == GroupFunction.Grouped) { fs.Grouping.Add(x.Name, x.Grouping); } });
            }
            HttpContext.Session.Set(FILTERS_STACK_KEY, fs);
            ViewBag.Current = fs.CurrentIndex;
            ViewBag.Count = fs.FiltersCount;
        }

        /// <summary>
        /// Shared read used after each stack edit. It combines GetFilter's text with the stack's
        /// fields, sorting and grouping and reads Count rows from Start. Null or empty fields
        /// become null, and null dictionaries become empty ones, before the call.
        /// </summary>
        [NonAction]
        private DisplayViewModel GetDisplayViewModel(ViewModel vm, FiltersStack fs, int Start, int Count)
        {
            vm.OwnerName = User.Email;
            return personalAreaViewsManager.Read(vm, GetFilter(vm, fs), (fs.Fields == null || fs.Fields.Count == 0) ? null : fs.Fields,
                fs.Sorting ?? new Dictionary<string, bool>(), fs.Grouping ?? new Dictionary<string, GroupFunction>(), Start, Count);
        }

        /// <summary>
        /// Returns the scope clause for the view name, followed by AND and the stack's current
        /// filter when one exists. For user 42, view "calls" and current filter Cost&gt;0, the
        /// result is (ToAbonentID = 42 OR FromAbonentID = 42) AND Cost&gt;0 with a trailing space.
        /// With no current filter, only the scope clause is returned.
        /// </summary>
        [NonAction]
        private string GetFilter(ViewModel vm, FiltersStack fs)
        {
            string Filter = string.IsNullOrEmpty(fs.CurrentFilter) ? string.Empty : " AND " + fs.CurrentFilter + " ";
            string CallFilter = string.Empty;
            switch (vm.Name)
            {
                case "calls":
                    CallFilter = string.Format(@"(ToAbonentID = {0} OR FromAbonentID = {1})", User.ID, User.ID);
                    break;
                // group_calls scopes by department instead of abonent: every subdepartment of each
                // supervised group, or -1 when there are none, so the IN list is never empty.
                case "group_calls":
                    Dictionary<int, string> subordinate = abonentUsersManager.GetSubordinateGroups(User.ID);
                    int[] subG = subordinate.SelectMany(x => abonentUsersManager.GetSubdepartments(x.Key)).ToArray();
                    string ids = subG.Length == 0 ?
                        "-1" : string.Join(",", subG);
                    CallFilter = @"(ToDepartmentID IN (" + ids + ") OR FromDepartmentID IN (" + ids + "))";
                    break;
                // Any other name, including "traffic", gets the same abonent clause as calls.
                default:
                    CallFilter = string.Format(@"(ToAbonentID = {0} OR FromAbonentID = {1})", User.ID, User.ID);
                    break;
            }

            CallFilter += Filter;
            return CallFilter;
        }

        [NonAction]
        private void ManagerExportResult(object sender, ExportResultEventArgs e)
        {
            // Runs when the export manager raises ExportResult during Save in Export and records
            // the outcome in ExportSuccess.
            ExportSuccess = e.Successful;
        }

        /// <summary>
        /// Replaces coded values in the PBXID, CallDirection, CallType, RecType, ReleaseCause,
        /// NodeId and CategoryID columns with localized text from GetLocalizedCallViewField. Each
        /// column position is looked up once in RowsID, and a column missing from the view gives -1
        /// and is skipped in every row. Rows are changed in place and the same object is returned.
        /// </summary>
        [NonAction]
        private DisplayViewModel ReplaceIdsToNames(DisplayViewModel origin)
        {
            int PBXId = origin.RowsID.IndexOf("PBXID");
            int CDI = origin.RowsID.IndexOf("CallDirection");
            int CT = origin.RowsID.IndexOf("CallType");
            int RT = origin.RowsID.IndexOf("RecType");
            int REL = origin.RowsID.IndexOf("ReleaseCause");
            int NI = origin.RowsID.IndexOf("NodeId");
            int CID = origin.RowsID.IndexOf("CategoryID");
            foreach (var row in origin.Rows)
            {
                if (PBXId >= 0)
                {
                    row[PBXId] = TariscopeViewHelper.GetLocalizedCallViewField("pbxid", row[PBXId]);
                }
                if (CDI >= 0)
                {
                    row[CDI] = TariscopeViewHelper.GetLocalizedCallViewField("calldirection", row[CDI]);
                }
                if (CT >= 0)
                {
                    row[CT] = TariscopeViewHelper.GetLocalizedCallViewField("calltype", row[CT]);
                }
                if (RT >= 0)
                {
                    row[RT] = TariscopeViewHelper.GetLocalizedCallViewField("rectype", row[RT]);
                }
                if (REL >= 0)
                {
                    row[REL] = TariscopeViewHelper.GetLocalizedCallViewField("releasecause", row[REL]);
                }
                if (NI >= 0)
                {
                    row[NI] = TariscopeViewHelper.GetLocalizedCallViewField("nodeid", row[NI]);
                }
                if (CID >= 0)
                {
                    row[CID] = TariscopeViewHelper.GetLocalizedCallViewField("categoryid", row[CID]);
                }
            }
            return origin;
        }

        /// <summary>
        /// Formats a value as a literal for the filter text. Strings are put in single quotes with
        /// inner quotes doubled, and DateTime values are parsed and written in DateTimeISOFormat
        /// inside quotes. Decimals have commas turned into dots, and everything else goes through
        /// QuoteIfNotNumber, so decimal 12,5 becomes 12.5.
        /// </summary>
        [NonAction]
        private string ConvertValue(Type type, string value)
        {
            if (type == typeof(string)) { return "'" + value?.Replace("'", "''") + "'"; }
            // DateTime.Parse uses the current culture and throws on text it cannot read.
            if (type == typeof(DateTime)) { return "'" + DateTime.Parse(value).ToString(TariscopeViewsManagerExtensions.DateTimeISOFormat) + "'"; }
            if (type == typeof(decimal)) { return QuoteIfNotNumber(value.ToString().Replace(',', '.')); }
            return QuoteIfNotNumber(value);
        }

        /// <summary>
        /// Leaves null, and any text the invariant culture parses as a decimal number, unquoted, so
        /// 60, -3 and 12.5 pass through. Other text such as abc becomes 'abc', with inner single
        /// quotes doubled.
        /// </summary>
        [NonAction]
        private static string QuoteIfNotNumber(string value)
        {
            if (value == null || decimal.TryParse(value, NumberStyles.Number, CultureInfo.InvariantCulture, out _)) { return value; }
            return "'" + value.Replace("'", "''") + "'";
        }

        #endregion
    }
}
