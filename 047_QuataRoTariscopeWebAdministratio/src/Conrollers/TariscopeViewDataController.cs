/*
 * Serves the view-data pages: it opens a saved view, then answers paging, filtering, sorting,
 * grouping, row-action, save and export requests for it. Per-user state lives in a session
 * FiltersStack under FILTERS_STACK_KEY. OpenView creates that stack, and most other actions read
 * it, change it, store it back through SaveFiltersStack and re-query through GetDisplayViewModel,
 * which hands the stack's filter, fields, sorting and grouping to TariscopeViewsManager.Read.
 * Saving and renaming rebuild a FilterGridView from the view template plus the stack and write it
 * as XML under the user's folder. Export writes a temp file and records its path in the session.
 * DownloadExport accepts only that recorded path.
 */
using Microsoft.AspNetCore.Authorization;
using Microsoft.AspNetCore.Identity;
using Microsoft.AspNetCore.Http;
using Microsoft.AspNetCore.Mvc;
using QuataRo.Tariscope.WebAdministration.Export;
using QuataRo.Shared.Extensions;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Controllers.Base;
using QuataRo.Tariscope.WebAdministration.Database.Context;
using QuataRo.Tariscope.WebAdministration.Filters;
using QuataRo.Tariscope.WebAdministration.Helpers;
using QuataRo.Tariscope.WebAdministration.Managers;
using QuataRo.Tariscope.WebAdministration.Managers.Managers;
using QuataRo.Tariscope.WebAdministration.Managers.Nodes;
using QuataRo.Tariscope.WebAdministration.Models;
using QuataRo.Tariscope.WebAdministration.Models.PersonalArea;
using QuataRo.Tariscope.WebAdministration.TariscopeViews.Helpers;
using QuataRo.Tariscope.WebAdministration.TariscopeViews.Managers;
using QuataRo.Tariscope.WebAdministration.TariscopeViews.Models;
using ViewTypeModel = QuataRo.Tariscope.WebAdministration.TariscopeViews.Models.ViewTypeModel;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Threading.Tasks;

namespace QuataRo.Tariscope.WebAdministration.Conrollers
{
    /// <summary>
    /// Runs the LicenseOverflowGlobal filter, built through dependency injection by TypeFilter,
    /// before every action of this controller.
    /// </summary>
    [TypeFilter(typeof(LicenseOverflowGlobal))]
    public class TariscopeViewDataController : BaseManagementController
    {
        /// <summary>
        /// Session key for the per-user FiltersStack. OpenView writes it, and almost every other
        /// action reads it.
        /// </summary>
        private const string FILTERS_STACK_KEY = "TariscopeViewDataFiltersStack";
        /// <summary>
        /// Session key for the path of the last export file. DownloadExport serves a file only when
        /// the request names this exact path.
        /// </summary>
        private const string EXPORT_FILE_KEY = "TariscopeViewDataExportFile";
        /// <summary>
        /// Row count asked for on the first load of a view (ReadView). Later pages come through
        /// ReadPartialView with Start and Count.
        /// </summary>
        private const int FIRST_GROUP_SIZE = 1000;
        /// <summary>
        /// Reads view definitions: fields, SQL filters, row limits, history and data rows.
        /// </summary>
        private readonly TariscopeViewsManager tariscopeViewsManager;
        /// <summary>
        /// Saves named filters, deletes or recharges rows, and is the data source for export.
        /// </summary>
        private readonly TariscopeViewDataManager tariscopeViewDataManager;
        private readonly UserManager<TariscopeUser> userManager;
        private readonly CategoriesManager categoriesManager;
        private readonly CallsManager callsManager;
        private readonly DevicesManager devicesManager;

        /// <summary>
        /// Written only by ManagerExportResult while Export awaits the save. Export returns its
        /// value as the Successful flag, so it stays false if the export manager never raises
        /// ExportResult.
        /// </summary>
        private bool ExportSuccess;

        public TariscopeViewDataController(
            TariscopeViewsManager tariscopeViewsManager,
            TariscopeViewDataManager tariscopeViewDataManager,
            UserManager<TariscopeUser> userManager,
            CategoriesManager categoriesManager,
            CallsManager callsManager,
            DevicesManager devicesManager)
        {
            this.tariscopeViewsManager = tariscopeViewsManager;
            this.tariscopeViewDataManager = tariscopeViewDataManager;
            this.userManager = userManager;
            this.categoriesManager = categoriesManager;
            this.callsManager = callsManager;
            this.devicesManager = devicesManager;
        }

        #region SQL filter

        /// <summary>
        /// Admin only. Makes sure the session stack is seeded from the view's definition, then
        /// returns the stack's current filter text for the SQL editor.
        /// </summary>
        [Authorize(Roles = "admin")]
        [Route("TariscopeViews/Read_SQL")]
        [HttpPost]
        public IActionResult ReadViewSQL(string Name, ViewTypeModel Type, ViewOwnerModel OwnerType, string OwnerName, string Group)
        {
            ViewModel vm = new ViewModel()
            {
                Name = Name,
                OwnerName = OwnerName,
                ViewType = Type,
                OwnerType = OwnerType,
                Group = Group ?? ""
            };
            // The stack is expected to already exist in the session, created by OpenView.
            FiltersStack fs = HttpContext.Session.Get<FiltersStack>(FILTERS_STACK_KEY);
            SaveFiltersStack(vm, fs);
            return Json(new
            {
                Successful = true,
                NumberSQLFilter = fs.CurrentFilter,
            });
        }

        /// <summary>
        /// Admin only. Replaces the whole filter history with the SQL text from the request body,
        /// after the manager has validated it against the view.
        /// </summary>
        [Authorize(Roles = "admin")]
        [Route("TariscopeViews/Write_SQL")]
        [HttpPost]
        public IActionResult WriteViewSQL(
            string Name, ViewTypeModel Type, ViewOwnerModel OwnerType, string OwnerName, string Group,
            [FromBody] string Filter)
        {
            ViewModel vm = new ViewModel()
            {
                Name = Name,
                OwnerName = OwnerName,
                ViewType = Type,
                OwnerType = OwnerType,
                Group = Group ?? ""
            };
            FiltersStack fs = HttpContext.Session.Get<FiltersStack>(FILTERS_STACK_KEY);
            // Starts as success. Only an invalid, non-empty filter switches it to the error
            // message.
            var result = new
            {
                Successful = true,
                Message = string.Empty,
            };
            Filter = Filter.Replace("\u200B", ""); // remove the zero-width space characters
            // An empty filter (also one made only of zero-width spaces) clears the history, which
            // removes any extra filter on the view.
            if (string.IsNullOrEmpty(Filter))
            {
                fs.Clear();
            }
            else
            if (tariscopeViewsManager.CheckSQLFilter(vm, Filter))
            {
                // Clearing before adding leaves the new SQL as the only entry, so Prev/Next cannot
                // step back to older filters.
                fs.Clear();
                fs.Add(Filter);
            }
            else
            {
                result = new
                {
                    Successful = false,
                    Message = Resources.Resource.ViewSQLError,
                };
            }
            // Saved in every branch, so the stack's fields, sorting and grouping are seeded from
            // the view even when the SQL was rejected.
            SaveFiltersStack(vm, fs);
            return Json(result);
        }

        #endregion

        #region Edit Mode

        /// <summary>
        /// Builds the field-picker table. Fields named in the session stack come first, visible and
        /// in the stack's order. All other fields follow, hidden, in the view's own order.
        /// </summary>
        [Route("TariscopeViews/GetFields")]
        [HttpGet]
        public IActionResult GetFields(string Name, ViewTypeModel Type, ViewOwnerModel OwnerType, string OwnerName, string Group)
        {
            FiltersStack fs = HttpContext.Session.Get<FiltersStack>(FILTERS_STACK_KEY);
            List<ViewFieldModel> viewFields = tariscopeViewsManager.GetFileds(new ViewModel()
            {
                Name = Name,
                OwnerName = OwnerName,
                OwnerType = OwnerType,
                Group = Group,
            });
            List<ViewFieldModel> targetViewFields = new List<ViewFieldModel>();
            // Example: stack fields [B, A] and view fields [A, B, C] give the list B, A (both
            // visible) and then C (hidden). Stack names the view lacks are skipped.
            foreach (string item in fs.Fields)
            {
                ViewFieldModel sfvm = viewFields.FirstOrDefault(x => x.Name == item);
                if (sfvm != null)
                {
                    sfvm.Visible = true;
                    targetViewFields.Add(sfvm);
                    // Removing each matched field leaves viewFields holding only the unselected
                    // ones for the second pass.
                    viewFields.Remove(sfvm);
                }
            }
            if (viewFields.Count > 0)
            {
                foreach (ViewFieldModel item in viewFields)
                {
                    item.Visible = false;
                    targetViewFields.Add(item);
                }
            }
            return PartialView("~/Views/TariscopeViews/SelectFieldsTable.cshtml", targetViewFields);
        }

        /// <summary>
        /// Field picker for a new, empty view. It lists the default fields of the view type's
        /// template, built with an empty filter and a row limit of 0. The session is not touched.
        /// </summary>
        [Route("TariscopeViews/GetFieldsForEmpty")]
        [HttpGet]
        public IActionResult GetFields(ViewTypeModel Type)
        {
            List<ViewFieldModel> viewFields = new List<ViewFieldModel>();
            FilterGridView view = TariscopeViewCreator.CreateView(Type, string.Empty, 0);
            foreach (FilterViewField item in view.Fields)
            {
                viewFields.Add(new ViewFieldModel()
                {
                    Name = item.FullName,
                    DisplayName = item.DisplayName,
                    DataType = item.DataType,
                    Visible = item.Visible,
                    SortedBy = item.IsSortedBy,
                    SortedDirection = item.SortDirection,
                    Grouping = item.GetGroupFunction(),
                });
            }
            return PartialView("~/Views/TariscopeViews/SelectFieldsTable.cshtml", viewFields);
        }

        /// <summary>
        /// Stores the comma-separated field list from the field picker in the session stack and
        /// returns the table re-read with those columns and Count rows.
        /// </summary>
        [Route("TariscopeViews/SetFields")]
        [HttpGet]
        public IActionResult SetFields(
            string Name, ViewTypeModel Type, ViewOwnerModel OwnerType, string OwnerName, string Group,
            string Fields, int Count)
        {
            ViewModel vm = new ViewModel()
            {
                Name = Name,
                OwnerName = OwnerName,
                ViewType = Type,
                OwnerType = OwnerType,
                Group = Group
            };
            FiltersStack fs = HttpContext.Session.Get<FiltersStack>(FILTERS_STACK_KEY);
            // Clear then AddRange replaces the selection instead of merging it. Example: "A,B"
            // gives exactly [A, B]. An empty string gives a single empty name.
            fs.Fields.Clear();
            fs.Fields.AddRange(Fields.Split(','));
            HttpContext.Session.Set(FILTERS_STACK_KEY, fs);
            // The table view reads ViewBag.Current and ViewBag.Count to draw the filter-history
            // position.
            ViewBag.Current = fs.CurrentIndex;
            ViewBag.Count = fs.FiltersCount;
            // Read gets the stack's current filter and new field list. The other settings are
            // passed as null here, unlike the call in GetDisplayViewModel.
            return PartialView("~/Views/TariscopeViews/ViewsDataTable.cshtml",
                tariscopeViewsManager.Read(vm, fs.CurrentFilter, fs.Fields, null, null, null, Count, false, false));
        }
        #endregion Edit Mode

        #region Filter/Sorting/Grouping

        /// <summary>
        /// Entry point for a view. It resets the session stack, records the view in the user's
        /// history, and renders the page shell. The rows are loaded afterwards through ReadView.
        /// </summary>
        [Route("TariscopeViews/Open")]
        [HttpGet]
        public async Task<IActionResult> OpenView(
            string Name, ViewTypeModel Type, ViewOwnerModel OwnerType, string OwnerName, string Group)
        {
            TariscopeUser user = await userManager.GetUserAsync(User);
            // A missing OwnerName means the current user's own view, so the user's email is used
            // as owner.
            ViewModel vm = new ViewModel()
            {
                Name = Name,
                OwnerName = OwnerName ?? user.Email,
                ViewType = Type,
                OwnerType = OwnerType,
                Group = Group ?? ""
            };
            // A fresh stack discards the filters, sorting, grouping and row-limit override of any
            // view opened earlier in this session. It keeps the view's row limit for
            // ReadPartialView and FirstRead.
            HttpContext.Session.Set(FILTERS_STACK_KEY, new FiltersStack()
            {
                RowLimit = tariscopeViewsManager.GetRowLimit(vm)
            });
            // Adds this view to the user's recent-views list, capped at the configured history
            // size. Request and Response are passed along to the manager.
            tariscopeViewsManager.AddLast(user.Email, tariscopeViewsManager.GetHistorySize(), vm, Request, Response);
            // Only categories with Type 1 are offered in the page's category selector.
            ViewBag.Categories = categoriesManager.LoadAllCategories().Where(x => x.Type == 1).Select(x => x);
            ViewBag.IsAdmin = User.IsInRole("admin");
            LogHelper.WriteStatus(User, this, $"View '{Name}' is open.");
            return View("~/Views/TariscopeViews/ViewIndex.cshtml", vm);
        }

        /// <summary>
        /// Renames one of the caller's own views. The view is rebuilt from its template and current
        /// field settings, saved under the new name, and the old file is deleted.
        /// </summary>
        [Authorize(Policy = "adminandcomp")]
        [Route("TariscopeViews/Rename")]
        [HttpPost]
        public async Task<IActionResult> RenameView(
            string Name, string NewName, ViewTypeModel Type, ViewOwnerModel OwnerType, string OwnerName, string Group)
        {
            // Characters the manager treats as illegal are stripped from the new name before it
            // becomes part of a path.
            NewName = tariscopeViewsManager.RemoveIllegalSymbols(NewName);
            // The client may send the text "null" for a view outside any group, and it is mapped
            // to the root of the user's folder.
            if (Group == "null")
            {
                Group = "";
            }
            TariscopeUser user = await userManager.GetUserAsync(User);
            // Only views of type Your whose owner is the signed-in user can be renamed. Shared or
            // other users' views are refused.
            if (OwnerType != ViewOwnerModel.Your || OwnerName != user.Email)
            {
                LogHelper.WriteStatus(User, this, $"View '{Name}' cannot be ranamed.");
                return Json(new
                {
                    Successful = false
                });
            }
            // View files sit at RootViewsPath/<email>/<group>/<name>.xml. An empty group places
            // the file directly in the user's folder.
            string fileOld = Path.Combine(Settings.TariscopeSettings.RootViewsPath, user.Email, Group ?? "", Name) + ".xml";
            string fileNew = Path.Combine(Settings.TariscopeSettings.RootViewsPath, user.Email, Group ?? "", NewName) + ".xml";
            string userFolder = Path.Combine(Settings.TariscopeSettings.RootViewsPath, user.Email);
            // Both paths are normalized and must stay inside the user's own folder. A name or
            // group with segments such as ".." that resolves outside it is refused.
            if (!IsInFolder(fileOld, userFolder) || !IsInFolder(fileNew, userFolder))
            {
                LogHelper.WriteStatus(User, this, $"View '{Name}' cannot be ranamed.");
                return Json(new
                {
                    Successful = false
                });
            }
            ViewModel vm = new ViewModel()
            {
                Name = Name,
                OwnerName = OwnerName,
                ViewType = Type,
                OwnerType = OwnerType,
                Group = Group
            };
            // The view is rebuilt from the type's template with the stored SQL filter and row
            // limit, instead of copying the XML, and the saved field settings are applied on top.
            FilterGridView view = TariscopeViewCreator.CreateView(Type, tariscopeViewsManager.GetSQLFilter(vm) ?? "", tariscopeViewsManager.GetRowLimit(vm));
            view.Owner = user.Email;
            view.RowLimit = tariscopeViewsManager.GetRowLimit(vm);
            // The view's current field settings. They are matched to template fields by full name
            // below.
            List<ViewFieldModel> oldFields = tariscopeViewsManager.GetFileds(vm);
            view.SortedFieldNames = new List<string>();
            foreach (FilterViewField item in view.Fields)
            {
                ViewFieldModel field = oldFields.FirstOrDefault(x => x.Name == item.FullName);
                // Template fields absent from the stored view keep their template defaults.
                if (field == null)
                {
                    continue;
                }
                item.Visible = field.Visible;
                item.IsSortedBy = field.SortedBy;
                item.SortDirection = field.SortedDirection;
                item.SetGroupFunction(field.Grouping);
                if (field.SortedBy)
                {
                    view.SortedFieldNames.Add(item.FullName);
                }
            }
            // Visible fields are put back in their stored order. Example: stored visible order C,
            // A puts C before A in the new file.
            view.Fields.Reorder(oldFields.Where(x => x.Visible).Select(x => x.Name).ToList());
            // If the target already exists, the manager supplies an indexed file name, so an
            // existing view is never overwritten. The reported name then comes from that file.
            if (System.IO.File.Exists(fileNew))
            {
                // file already exists - get indexed filename
                fileNew = tariscopeViewsManager.IndexedFilename(
                    Path.Combine(Settings.TariscopeSettings.RootViewsPath, user.Email, Group ?? "", NewName), "xml");
            }
            view.Name = Path.GetFileNameWithoutExtension(fileNew);
            // The new file is written before the old one is deleted. If saving throws, the
            // original view file is still there.
            TariscopeViewCreator.SaveView(user.Email, view.Name, view.ToXml(), fileNew);
            System.IO.File.Delete(fileOld);
            LogHelper.WriteStatus(User, this, $"Rename view from '{Name}' to '{NewName}'.");
            return Json(new
            {
                Successful = true,
                Name = view.Name,
                Group = Group ?? "",
                ViewType = (int)Type
            });
        }

        /// <summary>
        /// Lifts the row limit for the rest of this session's view, until OpenView creates a new
        /// stack. Both ReadPartialView and GetDisplayViewModel check the flag.
        /// </summary>
        [Route("TariscopeViews/DisableRowLimit")]
        [HttpPost]
        public IActionResult DisableRowLimit()
        {
            FiltersStack fs = HttpContext.Session.Get<FiltersStack>(FILTERS_STACK_KEY);
            fs.DisabledRowLimit = true;
            HttpContext.Session.Set(FILTERS_STACK_KEY, fs);
            return Json(new
            {
                Successful = true,
            });
        }

        /// <summary>
        /// First page of the table: FIRST_GROUP_SIZE rows, cut down to the stack's row limit when
        /// one is set.
        /// </summary>
        [Route("TariscopeViews/Read")]
        [HttpGet]
        public IActionResult ReadView(
            string Name, ViewTypeModel Type, ViewOwnerModel OwnerType, string OwnerName, string Group)
        {
            return PartialView("~/Views/TariscopeViews/ViewsDataTable.cshtml", FirstRead(Name, Type, OwnerType, OwnerName, Group, FIRST_GROUP_SIZE));
        }

        /// <summary>
        /// Returns Count more rendered rows from offset Start, for infinite scrolling. End is true
        /// when no rows come back. InLimit tells the client a row limit is in force, and Limit that
        /// it has been reached.
        /// </summary>
        [Route("TariscopeViews/ReadPartial")]
        [HttpPost]
        public IActionResult ReadPartialView(
            string Name, ViewTypeModel Type, ViewOwnerModel OwnerType, string OwnerName, string Group, int Start, int Count)
        {
            FiltersStack fs = HttpContext.Session.Get<FiltersStack>(FILTERS_STACK_KEY);
            ViewBag.Current = fs.CurrentIndex;
            ViewBag.Count = fs.FiltersCount;
            ViewModel vm = new ViewModel()
            {
                Name = Name,
                OwnerName = OwnerName,
                ViewType = Type,
                OwnerType = OwnerType,
                Group = Group ?? ""
            };
            // The limit applies only when the view has a positive row limit that the user has not
            // disabled. Otherwise the else branch pages without bounds.
            if (fs.RowLimit > 0 && !fs.DisabledRowLimit)
            {
                // The whole requested block fits under the limit. Example: limit 1000, Start 0,
                // Count 200 reads rows 0 to 199.
                if (Start + Count <= fs.RowLimit)
                {
                    DisplayViewModel dvm = GetDisplayViewModel(vm, fs, Start, Count);
                    List<string> rows = new List<string>();
                    foreach (object[] row in dvm.Rows)
                    {
                        // Each row is turned into table-row markup on the server, using the column
                        // ids, types and hidden-column info of the read result.
                        rows.Add(TariscopeViewHelper.GenerateRowBody(dvm.RowsID, dvm.RowsType, row, dvm.ExtraHide));
                    }
                    return Json(new
                    {
                        Successful = true,
                        End = rows.Count == 0,
                        Rows = rows,
                        InLimit = true,
                        Limit = false
                    });
                }
                else
                {
                    // Shrinks the last block to end exactly at the limit. Example: limit 1000,
                    // Start 900, Count 200 gives Count 100.
                    Count = fs.RowLimit - Start;
                    // Start is at or past the limit (Start 1000, limit 1000 gives Count 0), so
                    // nothing is read and the client is told the limit was hit.
                    if (Count <= 0)
                    {
                        return Json(new
                        {
                            Successful = true,
                            End = true,
                            Rows = "",
                            InLimit = true,
                            Limit = true
                        });
                    }
                    DisplayViewModel dvm = GetDisplayViewModel(vm, fs, Start, Count);
                    List<string> rows = new List<string>();
                    foreach (object[] row in dvm.Rows)
                    {
                        rows.Add(TariscopeViewHelper.GenerateRowBody(dvm.RowsID, dvm.RowsType, row, dvm.ExtraHide));
                    }
                    return Json(new
                    {
                        Successful = true,
                        End = rows.Count == 0,
                        Rows = rows,
                        InLimit = true,
                        Limit = false
                    });
                }
            }
            else
            {
                DisplayViewModel dvm = GetDisplayViewModel(vm, fs, Start, Count);
                List<string> rows = new List<string>();
                foreach (object[] row in dvm.Rows)
                {
                    rows.Add(TariscopeViewHelper.GenerateRowBody(dvm.RowsID, dvm.RowsType, row, dvm.ExtraHide));
                }
                return Json(new
                {
                    Successful = true,
                    End = rows.Count == 0,
                    Rows = rows,
                    InLimit = false,
                    Limit = false
                });
            }
        }

        /// <summary>
        /// Adds an equality filter on one cell value ("Filter by selection").
        /// </summary>
        [Route("TariscopeViews/Read_FQ")]
        [HttpGet]
        public IActionResult ReadViewFQ(string Name, ViewTypeModel Type, ViewOwnerModel OwnerType, string OwnerName, string Group, string FieldName, string FieldValue, string FieldType, int Count)
        {
            return PartialView("~/Views/TariscopeViews/ViewsDataTable.cshtml",
                FirstReadFilter(Name, Type, OwnerType, OwnerName, Group, FieldName, FieldValue, FieldType, Count, "="));
        }

        /// <summary>
        /// Sets a group function on one field. Grouping is replaced per field, and the view's saved
        /// grouping is not reloaded.
        /// </summary>
        [Route("TariscopeViews/Read_Group")]
        [HttpGet]
        public IActionResult ReadViewGroup(
            string Name, ViewTypeModel Type, ViewOwnerModel OwnerType, string OwnerName, string Group, string FieldName, GroupFunction GroupType, int Count)
        {
            return PartialView("~/Views/TariscopeViews/ViewsDataTable.cshtml",
                FirstReadGroup(Name, Type, OwnerType, OwnerName, Group, FieldName, GroupType, Count));
        }

        /// <summary>
        /// Removes all grouping. The null field name and zero function are ignored because
        /// DeleteAll is set.
        /// </summary>
        [Route("TariscopeViews/Read_UnGroup")]
        [HttpGet]
        public IActionResult ReadViewUnGroup(
            string Name, ViewTypeModel Type, ViewOwnerModel OwnerType, string OwnerName, string Group, int Count)
        {
            return PartialView("~/Views/TariscopeViews/ViewsDataTable.cshtml",
                FirstReadGroup(Name, Type, OwnerType, OwnerName, Group, null, 0, Count, true));
        }

        /// <summary>
        /// Adds or replaces the sort on one field with the given direction.
        /// </summary>
        [Route("TariscopeViews/Read_Sort")]
        [HttpGet]
        public IActionResult ReadViewSort(
            string Name, ViewTypeModel Type, ViewOwnerModel OwnerType, string OwnerName, string Group, string FieldName, bool IsAsc, int Count)
        {
            return PartialView("~/Views/TariscopeViews/ViewsDataTable.cshtml",
                FirstReadSort(Name, Type, OwnerType, OwnerName, Group, FieldName, IsAsc, Count));
        }

        /// <summary>
        /// Removes the sort on one field. IsAsc is ignored when DeleteSelected is set.
        /// </summary>
        [Route("TariscopeViews/Read_UnSortSelected")]
        [HttpGet]
        public IActionResult ReadViewUnSortselected(
            string Name, ViewTypeModel Type, ViewOwnerModel OwnerType, string OwnerName, string Group, string FieldName, int Count)
        {
            return PartialView("~/Views/TariscopeViews/ViewsDataTable.cshtml",
                FirstReadSort(Name, Type, OwnerType, OwnerName, Group, FieldName, true, Count, true));
        }

        /// <summary>
        /// Removes all sorting.
        /// </summary>
        [Route("TariscopeViews/Read_UnSort")]
        [HttpGet]
        public IActionResult ReadViewUnSort(
            string Name, ViewTypeModel Type, ViewOwnerModel OwnerType, string OwnerName, string Group, int Count)
        {
            return PartialView("~/Views/TariscopeViews/ViewsDataTable.cshtml",
                FirstReadSort(Name, Type, OwnerType, OwnerName, Group, null, true, Count, true, true));
        }

        /// <summary>
        /// Same as Read_FQ but with "&lt;&gt;", so rows with that value are excluded.
        /// </summary>
        [Route("TariscopeViews/Read_NFQ")]
        [HttpGet]
        public IActionResult ReadViewNFQ(string Name, ViewTypeModel Type, ViewOwnerModel OwnerType, string OwnerName, string Group, string FieldName, string FieldValue, string FieldType, int Count)
        {
            return PartialView("~/Views/TariscopeViews/ViewsDataTable.cshtml",
                FirstReadFilter(Name, Type, OwnerType, OwnerName, Group, FieldName, FieldValue, FieldType, Count, "<>"));
        }

        /// <summary>
        /// Steps back to the previous filter in the stack's history.
        /// </summary>
        [Route("TariscopeViews/Read_Prev")]
        [HttpGet]
        public IActionResult ReadViewPrev(
            string Name, ViewTypeModel Type, ViewOwnerModel OwnerType, string OwnerName, string Group, int Count)
        {
            return PartialView("~/Views/TariscopeViews/ViewsDataTable.cshtml",
                FirstReadFilterMoving(Name, Type, OwnerType, OwnerName, Group, Count, false));
        }

        /// <summary>
        /// Steps forward in the filter history.
        /// </summary>
        [Route("TariscopeViews/Read_Next")]
        [HttpGet]
        public IActionResult ReadViewNext(
            string Name, ViewTypeModel Type, ViewOwnerModel OwnerType, string OwnerName, string Group, int Count)
        {
            return PartialView("~/Views/TariscopeViews/ViewsDataTable.cshtml",
                FirstReadFilterMoving(Name, Type, OwnerType, OwnerName, Group, Count, true));
        }

        /// <summary>
        /// Clears the whole filter history. Next is passed but has no effect once Clear is true.
        /// </summary>
        [Route("TariscopeViews/Read_Clear")]
        [HttpGet]
        public IActionResult ReadViewClear(
            string Name, ViewTypeModel Type, ViewOwnerModel OwnerType, string OwnerName, string Group, int Count)
        {
            return PartialView("~/Views/TariscopeViews/ViewsDataTable.cshtml",
                FirstReadFilterMoving(Name, Type, OwnerType, OwnerName, Group, Count, true, true));
        }

        /// <summary>
        /// Shows the rows related to one row by filtering on the parent call id looked up for that
        /// row's ID.
        /// </summary>
        [Route("TariscopeViews/Read_Related")]
        [HttpGet]
        public IActionResult ReadViewRelated(
            string Name, ViewTypeModel Type, ViewOwnerModel OwnerType, string OwnerName, string ID, int Count)
        {
            return PartialView("~/Views/TariscopeViews/ViewsDataTable.cshtml",
                FirstReadFilterRelated(Name, Type, OwnerType, OwnerName, ID, Count));
        }

        /// <summary>
        /// Filters to rows whose NumberA or NumberB is one of a comma-separated list of numbers.
        /// </summary>
        [Route("TariscopeViews/Read_Numbers")]
        [HttpGet]
        public IActionResult ReadViewNumbers(
            string Name, ViewTypeModel Type, ViewOwnerModel OwnerType, string OwnerName, string Group, string NumbersStr, int Count)
        {
            return PartialView("~/Views/TariscopeViews/ViewsDataTable.cshtml",
                FirstReadNumbers(Name, Type, OwnerType, OwnerName, Group, NumbersStr, Count));
        }

        /// <summary>
        /// Adds a period filter (year, month or a from/to range) bound from the query string.
        /// </summary>
        [Route("TariscopeViews/Read_Date")]
        [HttpGet]
        public IActionResult ReadViewDateFilter(
            string Name, ViewTypeModel Type, ViewOwnerModel OwnerType, string OwnerName, string Group, int Count, [FromQuery] ViewGlobalFilter gf)
        {
            return PartialView("~/Views/TariscopeViews/ViewsDataTable.cshtml",
                FirstReadDateFilter(gf, Name, Type, OwnerType, OwnerName, Group, Count));
        }

        #endregion  Filter/Sorting/Grouping

        #region Views Actions

        /// <summary>
        /// Admin only. Recharges the rows whose ids are listed in IDs, then returns the first page
        /// re-read with the session stack.
        /// </summary>
        [Authorize(Roles = "admin")]
        [Route("TariscopeViews/Recharge")]
        [HttpGet]
        public IActionResult ViewRecharge(string Name, ViewTypeModel Type, ViewOwnerModel OwnerType, string OwnerName, string Group, string IDs, int Count)
        {
            LogHelper.WriteStatus(User, this, $"Recharged selected rows in the opened view - '{Name}'");
            return PartialView("~/Views/TariscopeViews/ViewsDataTable.cshtml",
                FirstReadRecharge(Name, Type, OwnerType, OwnerName, Group, IDs, Count, false));
        }

        /// <summary>
        /// Admin only. Sets the category of the rows whose ids are listed in IDs.
        /// </summary>
        [Authorize(Roles = "admin")]
        [Route("TariscopeViews/UpdateCategory")]
        [HttpGet]
        public IActionResult ViewUpdateCategory(
            string Name, ViewTypeModel Type, ViewOwnerModel OwnerType, string OwnerName, string Group,
            string IDs, int Count, int CategoryID, [FromQuery] ViewGlobalFilter gf)
        {
            LogHelper.WriteStatus(User, this, $"Update category selected rows in the opened view - '{Name}'");
            // The value -2 selects the fraud category. If the manager returns none, category id 1
            // is used.
            if (CategoryID == -2)
            {
                var category = categoriesManager.GetFraudCategory(false);
                CategoryID = category?.ID ?? 1;
            }
            return PartialView("~/Views/TariscopeViews/ViewsDataTable.cshtml",
                FirstUpdateCategory(Name, Type, OwnerType, OwnerName, Group, IDs, Count, CategoryID, false));
        }

        /// <summary>
        /// Admin only. Sets the category of every row matched by the current filter, not just the
        /// selected ones. IDs is passed as "" because All makes it unused.
        /// </summary>
        [Authorize(Roles = "admin")]
        [Route("TariscopeViews/UpdateCategoryAll")]
        [HttpGet]
        public IActionResult ViewUpdateCategoryAll(
            string Name, ViewTypeModel Type, ViewOwnerModel OwnerType, string OwnerName, string Group,
            int Count, int CategoryID, [FromQuery] ViewGlobalFilter gf)
        {
            LogHelper.WriteStatus(User, this, $"Update category selected rows in the opened view - '{Name}'");
            if (CategoryID == -2)
            {
                var category = categoriesManager.GetFraudCategory(false);
                CategoryID = category?.ID ?? 1;
            }
            return PartialView("~/Views/TariscopeViews/ViewsDataTable.cshtml",
                FirstUpdateCategory(Name, Type, OwnerType, OwnerName, Group, "", Count, CategoryID, true));
        }

        /// <summary>
        /// Admin only. Recharges every row matched by the current filter.
        /// </summary>
        [Authorize(Roles = "admin")]
        [Route("TariscopeViews/RechargeAll")]
        [HttpGet]
        public IActionResult ViewRechargeAll(string Name, ViewTypeModel Type, ViewOwnerModel OwnerType, string OwnerName, string Group, int Count, [FromQuery] ViewGlobalFilter gf)
        {
            LogHelper.WriteStatus(User, this, $"Recharged all rows in the opened view - '{Name}'");
            return PartialView("~/Views/TariscopeViews/ViewsDataTable.cshtml",
                FirstReadRecharge(Name, Type, OwnerType, OwnerName, Group, null, Count, true));
        }

        /// <summary>
        /// Admin only. Deletes the rows whose ids are listed in IDs and returns the re-read first
        /// page.
        /// </summary>
        [Authorize(Roles = "admin")]
        [Route("TariscopeViews/Delete")]
        [HttpGet]
        public IActionResult ViewDelete(string Name, ViewTypeModel Type, ViewOwnerModel OwnerType, string OwnerName, string Group, string IDs, int Count, [FromQuery] ViewGlobalFilter gf)
        {
            LogHelper.WriteStatus(User, this, $"Deleted selected rows in the opened view - '{Name}'");
            return PartialView("~/Views/TariscopeViews/ViewsDataTable.cshtml",
                FirstReadRecharge(Name, Type, OwnerType, OwnerName, Group, IDs, Count, false, true));
        }

        #endregion

        #region Save View

        /// <summary>
        /// Admin only. Stores the current stack filter as a named filter, together with the view's
        /// own SQL filter, for the given owner and view type.
        /// </summary>
        [Authorize(Roles = "admin")]
        [Route("TariscopeViews/SaveFilter")]
        [HttpPost]
        public IActionResult ViewSaveFilter(string Name, ViewTypeModel Type, ViewOwnerModel OwnerType, string OwnerName, string FilterName)
        {
            FiltersStack fs = HttpContext.Session.Get<FiltersStack>(FILTERS_STACK_KEY);
            // No Group is set here, so the view's SQL filter is looked up with the model's default
            // group.
            string filter = tariscopeViewsManager.GetSQLFilter(new ViewModel()
            {
                Name = Name,
                OwnerName = OwnerName,
                ViewType = Type,
                OwnerType = OwnerType,
            });
            tariscopeViewDataManager.SaveFilter(FilterName, filter, fs.CurrentFilter, OwnerName, Type.ToString());
            LogHelper.WriteStatus(User, this, $"Created new sql filter - '{FilterName}'");
            return Json(new
            {
                Successful = true,
            });
        }

        /// <summary>
        /// Saves the open view, with its current session state, as a new view of the caller in the
        /// root of the caller's folder.
        /// </summary>
        [Authorize(Policy = "adminandcomp")]
        [Route("TariscopeViews/SaveView")]
        [HttpPost]
        public async Task<IActionResult> ViewCreateNew(
            string Name, ViewTypeModel Type, ViewOwnerModel OwnerType, string OwnerName,
            string ViewName, string Group)
        {
            ViewName = tariscopeViewsManager.RemoveIllegalSymbols(ViewName);
            FiltersStack fs = HttpContext.Session.Get<FiltersStack>(FILTERS_STACK_KEY);
            ViewModel vm = new ViewModel()
            {
                Name = Name,
                OwnerName = OwnerName,
                ViewType = Type,
                OwnerType = OwnerType,
                Group = Group
            };
            // The view's stored SQL filter and row limit are what the new view starts from.
            string filter = tariscopeViewsManager.GetSQLFilter(vm);
            int RowLimit = tariscopeViewsManager.GetRowLimit(vm);
            string fullFilter;
            // Both filters are joined with AND when both are present. Example: "A=1" and "B=2"
            // give "A=1 AND B=2". Otherwise whichever one is non-blank is used.
            if (!string.IsNullOrWhiteSpace(filter) && !string.IsNullOrWhiteSpace(fs.CurrentFilter))
            {
                fullFilter = filter + " AND " + fs.CurrentFilter;
            }
            else if (!string.IsNullOrWhiteSpace(filter))
            {
                fullFilter = filter;
            }
            else
            {
                fullFilter = fs.CurrentFilter;
            }
            TariscopeUser user = await userManager.GetUserAsync(User);
            FilterGridView view = TariscopeViewCreator.CreateView(Type, fullFilter, RowLimit);
            view.Owner = user.Email;
            // Everything starts hidden. Only fields in the session's selection are then made
            // visible.
            view.Fields.ForEach(x => x.Visible = false);
            foreach (FilterViewField item in view.Fields)
            {
                item.Visible = fs.Fields.Contains(item.FullName);
            }
            // Field order follows the session selection, so columns keep the order the user chose.
            view.Fields.Reorder(fs.Fields);
            view.SortedFieldNames = new List<string>();
            // Sorting values mean ascending when true. Each sorted field is both flagged on the
            // field and listed in SortedFieldNames.
            foreach (FilterViewField item in view.Fields)
            {
                if (fs.Sorting.ContainsKey(item.FullName))
                {
                    view.SortedFieldNames.Add(item.FullName);
                    item.IsSortedBy = true;
                    item.SortDirection = fs.Sorting[item.FullName] ? SortDirection.Asc : SortDirection.Desc;
                }
            }
            // Grouping functions from the session are copied onto matching fields. Other fields
            // keep the template's function.
            foreach (FilterViewField item in view.Fields)
            {
                if (fs.Grouping.ContainsKey(item.FullName))
                {
                    item.SetGroupFunction(fs.Grouping[item.FullName]);
                }
            }
            // set viewname. check for override                       
            string file = Path.Combine(Settings.TariscopeSettings.RootViewsPath, user.Email, ViewName) + ".xml";
            // An existing view of that name is not overwritten. An indexed name is used instead
            // and returned to the client.
            if (System.IO.File.Exists(file))
            {
                file = tariscopeViewsManager.IndexedFilename(Path.Combine(Settings.TariscopeSettings.RootViewsPath, user.Email, ViewName), "xml");
            }
            view.Name = Path.GetFileNameWithoutExtension(file);
            TariscopeViewCreator.SaveView(user.Email, view.Name, view.ToXml(), file);
            LogHelper.WriteStatus(User, this, $"Created new view - '{view.Name}', based on opened view - '{Name}'");
            return Json(new
            {
                Successful = true,
                Name = view.Name
            });
        }

        /// <summary>
        /// Overwrites the open view's file with the current session state. Admins may save any view
        /// under the views root. Other users may save only their own views, in their own folder.
        /// </summary>
        [Authorize(Policy = "adminandcomp")]
        [Route("TariscopeViews/SaveChanges")]
        [HttpPost]
        public IActionResult ViewSaveChanges(string Name, ViewTypeModel Type, ViewOwnerModel OwnerType, string OwnerName, string Group)
        {
            FiltersStack fs = HttpContext.Session.Get<FiltersStack>(FILTERS_STACK_KEY);
            ViewModel vm = new ViewModel()
            {
                Name = Name,
                OwnerName = OwnerName,
                ViewType = Type,
                OwnerType = OwnerType,
                Group = Group,
            };
            string filter = tariscopeViewsManager.GetSQLFilter(vm);
            int RowLimit = tariscopeViewsManager.GetRowLimit(vm);
            string fullFilter;
            if (!string.IsNullOrWhiteSpace(filter) && !string.IsNullOrWhiteSpace(fs.CurrentFilter))
            {
                fullFilter = filter + " AND " + fs.CurrentFilter;
            }
            else if (!string.IsNullOrWhiteSpace(filter))
            {
                fullFilter = filter;
            }
            else
            {
                fullFilter = fs.CurrentFilter;
            }
            FilterGridView view = TariscopeViewCreator.CreateView(Type, fullFilter, RowLimit);
            // The owner and name come from the request, so the file stays at its current place
            // instead of moving to the caller's folder.
            view.Owner = vm.OwnerName;
            view.Name = vm.Name;
            view.Fields.ForEach(x => x.Visible = false);
            foreach (FilterViewField item in view.Fields)
            {
                item.Visible = fs.Fields.Contains(item.FullName);
            }
            view.Fields.Reorder(fs.Fields);
            view.SortedFieldNames = new List<string>();
            foreach (FilterViewField item in view.Fields)
            {
                if (fs.Sorting.ContainsKey(item.FullName))
                {
                    view.SortedFieldNames.Add(item.FullName);
                    item.IsSortedBy = true;
                    item.SortDirection = fs.Sorting[item.FullName] ? SortDirection.Asc : SortDirection.Desc;
                }
            }
            foreach (FilterViewField item in view.Fields)
            {
                if (fs.Grouping.ContainsKey(item.FullName))
                {
                    item.SetGroupFunction(fs.Grouping[item.FullName]);
                }
            }
            // The target path is built from request values and is checked just below before
            // anything is deleted.
            string file = Path.Combine(Settings.TariscopeSettings.RootViewsPath, vm.OwnerName, Group ?? "", vm.Name) + ".xml";
            // Waits synchronously for the user lookup, because this action is not async.
            TariscopeUser user = userManager.GetUserAsync(User).GetAwaiter().GetResult();
            bool isAdmin = User.IsInRole("admin");
            // Refused when a non-admin targets another owner's view, or when the normalized path
            // leaves the allowed folder: the whole views root for admins, the user's folder
            // otherwise.
            if ((!isAdmin && vm.OwnerName != user.Email)
                || !IsInFolder(file, isAdmin ? Settings.TariscopeSettings.RootViewsPath : Path.Combine(Settings.TariscopeSettings.RootViewsPath, user.Email)))
            {
                LogHelper.WriteStatus(User, this, $"Changes for '{view.Name}' view cannot be saved.");
                return Json(new
                {
                    Successful = false,
                });
            }
            // The old file is deleted first and then written again by SaveView. If the save fails
            // after the delete, the view file is gone.
            System.IO.File.Delete(file);
            TariscopeViewCreator.SaveView(vm.OwnerName, view.Name, view.ToXml(), file);
            LogHelper.WriteStatus(User, this, $"Save changed for '{view.Name}' view.");
            return Json(new
            {
                Successful = true,
            });
        }

        #endregion

        #region Export

        /// <summary>
        /// Exports the open view's rows under the session filter and field selection to a temp file
        /// in the requested format. It returns the file path for a later DownloadExport call.
        /// </summary>
        [Route("TariscopeViews/ExportData")]
        [HttpPost]
        public async Task<IActionResult> Export(string type, string Name, ViewTypeModel ViewType, ViewOwnerModel OwnerType, string OwnerName, string Group)
        {
            try
            {
                FiltersStack fs = HttpContext.Session.Get<FiltersStack>(FILTERS_STACK_KEY);
                // Id columns such as PBX, call type and category are replaced with readable names
                // before export. The rows are stored on the data manager, which the export manager
                // reads.
                tariscopeViewDataManager.DataFroExport = ReplaceIdsToNames(this.tariscopeViewsManager.Read(new ViewModel()
                {
                    Name = Name,
                    OwnerName = OwnerName,
                    ViewType = ViewType,
                    OwnerType = OwnerType,
                    Group = Group,
                },
                fs.CurrentFilter,
                fs.Fields.Count == 0 ? null : fs.Fields, null, null, null, null, false, true));
                // Long names in the export data are replaced before writing.
                tariscopeViewDataManager.DataFroExport.ReplaceLongNames();

                TariscopeExportFileManager manager = new TariscopeExportFileManager();
                // The export manager reports success through this event. The handler copies the
                // flag into ExportSuccess, which is returned below.
                manager.ExportResult += ManagerExportResult;
                string ExportFilePath = TempPathManager.GetTempFileName(type);
                switch (type)
                {
                    case "xlsx":
                        tariscopeViewDataManager.Format = ExportTo.Excel;
                        break;
                    case "html":
                        tariscopeViewDataManager.Format = ExportTo.Html;
                        break;
                    case "csv":
                        // CSV output gets an extra ".txt" on top of the temp name made for "csv".
                        ExportFilePath += ".txt";
                        tariscopeViewDataManager.Format = ExportTo.Csv;
                        break;
                    case "pdf":
                        tariscopeViewDataManager.Format = ExportTo.Pdf;
                        break;
                    // Unknown type strings fall back to Excel, although the temp file name was
                    // made from the given type.
                    default:
                        tariscopeViewDataManager.Format = ExportTo.Excel;
                        break;
                }
                await manager.Save(tariscopeViewDataManager.Format, tariscopeViewDataManager, ExportFilePath);
                LogHelper.WriteStatus(User, this, $"Export the opened view - '{Name}' to {type}");
                // Recording the path lets DownloadExport check that the file asked for was
                // produced by this session's last export.
                HttpContext.Session.SetString(EXPORT_FILE_KEY, ExportFilePath);
                return Json(new
                {
                    Successful = ExportSuccess,
                    File = ExportFilePath
                });
            }
            catch (Exception ex)
            {
                // Errors are logged and returned as JSON, with message and stack trace, and are
                // not rethrown.
                Logger.Info(string.Format("An error occurred while exporting the view: {0}", ex.Message.ToString()));
                return Json(new
                {
                    Successful = false,
                    ErrorMessadge = ex.Message,
                    ErrorStackTrace = ex.StackTrace
                });
            }
        }

        /// <summary>
        /// Sends the exported file once and deletes it. The request must name the path stored by
        /// Export in this session, and that path must lie in the temp export folder for the given
        /// type.
        /// </summary>
        [Route("TariscopeViews/DownloadExportData")]
        [HttpGet]
        public FileResult DownloadExport(string file, string type)
        {
            // A missing or different path, for example from another session or an older export,
            // returns null instead of a file.
            if (!string.IsNullOrWhiteSpace(file) && file == HttpContext.Session.GetString(EXPORT_FILE_KEY))
            {
                byte[] export;
                FileResult result;
                try
                {
                    string exportPath = Path.GetFullPath(file);
                    // The path is normalized first, so a path that leaves the export folder
                    // through relative segments fails the prefix check.
                    if (!IsInExportFolder(exportPath, type))
                    {
                        Logger.Info("The temporary file for export does not exist.");
                        return null;
                    }
                    export = System.IO.File.ReadAllBytes(exportPath);
                    // Deleting right after reading makes the file one-time: a second download of
                    // the same path fails at ReadAllBytes and returns null from the catch.
                    if (System.IO.File.Exists(exportPath))
                    {
                        System.IO.File.Delete(exportPath);
                    }
                    // The download name is built from the current local time without zero padding.
                    // Example: month 3 and day 5 appear as "35". The extension is the requested
                    // type.
                    result = File(export, "application/octet-stream", string.Format("Export_view_data_{0}{1}{2}{3}{4}{5}.{6}",
                        DateTime.Now.Year,
                        DateTime.Now.Month,
                        DateTime.Now.Day,
                        DateTime.Now.Hour,
                        DateTime.Now.Minute,
                        DateTime.Now.Second,
                        type));
                }
                catch (Exception ex)
                {
                    Logger.Info(string.Format("En error of reading the temporary file for export: {0}", ex.Message.ToString()));
                    result = null;
                }
                return result;
            }
            else
            {
                Logger.Info("The temporary file for export does not exist.");
                return null;
            }
        }

        /// <summary>
        /// Finds the export folder by asking TempPathManager for a new temp name of that type and
        /// taking its directory.
        /// </summary>
        [NonAction]
        private static bool IsInExportFolder(string fullPath, string type)
        {
            string exportFolder = Path.GetDirectoryName(Path.GetFullPath(TempPathManager.GetTempFileName(type)));
            if (string.IsNullOrEmpty(exportFolder))
            {
                return false;
            }
            // A trailing separator is added so that a sibling folder whose name only begins with
            // the export folder's name does not match.
            if (!exportFolder.EndsWith(Path.DirectorySeparatorChar.ToString()))
            {
                exportFolder += Path.DirectorySeparatorChar;
            }
            // The comparison ignores case.
            return fullPath.StartsWith(exportFolder, StringComparison.OrdinalIgnoreCase);
        }

        /// <summary>
        /// True when the normalized file path starts with the normalized folder plus a separator.
        /// Example: folder "/v/u" and file "/v/u/../x.xml" resolve to "/v/x.xml", which fails.
        /// </summary>
        [NonAction]
        private static bool IsInFolder(string file, string folder)
        {
            string root = Path.GetFullPath(folder);
            if (!root.EndsWith(Path.DirectorySeparatorChar.ToString()))
            {
                root += Path.DirectorySeparatorChar;
            }
            return Path.GetFullPath(file).StartsWith(root, StringComparison.OrdinalIgnoreCase);
        }

        /// <summary>
        /// Handler for the export manager's ExportResult event. It copies the reported flag into
        /// ExportSuccess.
        /// </summary>
        [NonAction]
        private void ManagerExportResult(object sender, ExportResultEventArgs e)
        {
            ExportSuccess = e.Successful;
        }

        #endregion

        /// <summary>
        /// Seeds the session stack and returns the number list for the current filter (an int and
        /// two strings per entry) to the number-selection table.
        /// </summary>
        [Route("TariscopeViews/GetNumbers")]
        [HttpGet]
        public IActionResult GetNumbersChoosingView(string Name, ViewTypeModel Type, ViewOwnerModel OwnerType, string OwnerName, string Group)
        {
            ViewModel vm = new ViewModel()
            {
                Name = Name,
                OwnerName = OwnerName,
                ViewType = Type,
                OwnerType = OwnerType,
                Group = Group
            };

            FiltersStack fs = HttpContext.Session.Get<FiltersStack>(FILTERS_STACK_KEY);
            SaveFiltersStack(vm, fs);
            List<Tuple<int, string, string>> result = tariscopeViewsManager.GetViewNumbers(vm, fs.CurrentFilter);
            return PartialView("~/Views/TariscopeViews/NumberIPTable.cshtml", result);
        }

        /// <summary>
        /// Turns a cell value into a SQL literal for the filters built in this controller. Strings
        /// and dates are quoted with embedded single quotes doubled. Values that parse as invariant
        /// decimals are left unquoted. Any other value is quoted.
        /// </summary>
        [NonAction]
        private string ConvertValue(Type type, string value)
        {
            if (type == typeof(string))
            {
                // Example: O'Neil becomes 'O''Neil'. A null value gives "''" because the
                // null-conditional yields null, which concatenates as empty.
                return "'" + value?.Replace("'", "''") + "'";
            }
            if (type == typeof(DateTime))
            {
                // The value is parsed with the server's culture and written in the format given by
                // DateTimeISOFormat. A value that does not parse throws FormatException.
                return "'" + DateTime.Parse(value).ToString(TariscopeViewsManagerExtensions.DateTimeISOFormat) + "'";
            }
            // Example: a decimal value "12,50" becomes 12.50, which then passes the invariant
            // parse below and is returned unquoted.
            if (type == typeof(decimal))
            {
                //Currencies need to have a " . " instead of a " , " so that filtering works well!
                value = value.ToString().Replace(',', '.');
            }
            // Also reached when type is null, that is, when Type.GetType could not resolve the
            // name. Numeric text stays bare, and anything else is quoted like a string.
            if (!decimal.TryParse(value, NumberStyles.Float, CultureInfo.InvariantCulture, out _))
            {
                return "'" + value?.Replace("'", "''") + "'";
            }
            return value;
        }

        /// <summary>
        /// Initial read. Count is capped by the row limit held in the stack. The stack is saved
        /// after the read, seeding fields, sorting and grouping from the view when they are empty.
        /// </summary>
        [NonAction]
        private DisplayViewModel FirstRead(string Name, ViewTypeModel Type, ViewOwnerModel OwnerType, string OwnerName, string Group, int Count)
        {
            ViewModel vm = new ViewModel()
            {
                Name = Name,
                OwnerName = OwnerName,
                ViewType = Type,
                OwnerType = OwnerType,
                Group = Group ?? ""
            };
            FiltersStack fs = HttpContext.Session.Get<FiltersStack>(FILTERS_STACK_KEY);
            // Example: Count 1000 with RowLimit 300 reads 300 rows. A RowLimit of 0 leaves Count
            // as it is.
            if (fs.RowLimit != 0 && Count > fs.RowLimit)
            {
                Count = fs.RowLimit;
            }
            DisplayViewModel score = GetDisplayViewModel(vm, fs, 0, Count);
            SaveFiltersStack(vm, fs);
            return score;
        }

        [NonAction]
        private DisplayViewModel FirstReadFilter(
            string Name, ViewTypeModel Type, ViewOwnerModel OwnerType, string OwnerName, string Group, string FieldName, string FieldValue, string FieldType, int Count, string Predicate)
        {
            ViewModel vm = new ViewModel()
            {
                Name = Name,
                OwnerName = OwnerName,
                ViewType = Type,
                OwnerType = OwnerType,
                Group = Group ?? ""
            };
            FiltersStack fs = HttpContext.Session.Get<FiltersStack>(FILTERS_STACK_KEY);
            // The filter is added only when the field name has nothing but letters, digits, '_',
            // '.', '[' and ']'. Otherwise the table is re-read without a new filter.
            if (!string.IsNullOrEmpty(FieldName)
                && FieldName.All(c => char.IsLetterOrDigit(c) || c == '_' || c == '.' || c == '[' || c == ']'))
            {
                // Example: FieldName Cost, FieldType "System.Decimal", value "1,5" and predicate
                // "=" add the filter Cost=1.5 to the stack's history.
                fs.Add(FieldName + Predicate + ConvertValue(System.Type.GetType(FieldType), FieldValue));
            }
            SaveFiltersStack(vm, fs);
            return GetDisplayViewModel(vm, fs, 0, Count);
        }

        [NonAction]
        private DisplayViewModel FirstReadSort(string Name, ViewTypeModel Type, ViewOwnerModel OwnerType, string OwnerName, string Group, string FieldName, bool IsAsc, int Count, bool DeleteSelected = false, bool DeleteAll = false)
        {
            ViewModel vm = new ViewModel()
            {
                Name = Name,
                OwnerName = OwnerName,
                ViewType = Type,
                OwnerType = OwnerType,
                Group = Group ?? ""
            };
            FiltersStack fs = HttpContext.Session.Get<FiltersStack>(FILTERS_STACK_KEY);
            // DeleteAll takes precedence over DeleteSelected. Only when both are false is the
            // field's sort added or replaced.
            if (DeleteAll)
            {
                fs.Sorting.Clear();
            }
            else if (DeleteSelected)
            {
                if (fs.Sorting.ContainsKey(FieldName))
                {
                    fs.Sorting.Remove(FieldName);
                }
            }
            else
            {
                // Removing first avoids the exception Dictionary.Add throws on a duplicate key, so
                // a field can change direction.
                if (fs.Sorting.ContainsKey(FieldName))
                {
                    fs.Sorting.Remove(FieldName);
                }
                fs.Sorting.Add(FieldName, IsAsc);
            }
            // LoadSorting is false, so removing sorts is not undone by reloading the view's saved
            // sorting when the dictionary becomes empty.
            SaveFiltersStack(vm, fs, false);
            return GetDisplayViewModel(vm, fs, 0, Count);
        }

        [NonAction]
        private DisplayViewModel FirstReadGroup(string Name, ViewTypeModel Type, ViewOwnerModel OwnerType, string OwnerName, string Group, string FieldName, GroupFunction GF, int Count, bool DeleteAll = false)
        {
            ViewModel vm = new ViewModel()
            {
                Name = Name,
                OwnerName = OwnerName,
                ViewType = Type,
                OwnerType = OwnerType,
                Group = Group ?? ""
            };
            FiltersStack fs = HttpContext.Session.Get<FiltersStack>(FILTERS_STACK_KEY);
            if (DeleteAll)
            {
                fs.Grouping.Clear();
            }
            else
            {
                // Same remove-then-add as sorting: one group function per field, replaced on each
                // call.
                if (fs.Grouping.ContainsKey(FieldName))
                {
                    fs.Grouping.Remove(FieldName);
                }
                fs.Grouping.Add(FieldName, GF);
            }
            // Both loads are disabled, so an emptied sorting or grouping stays empty instead of
            // being refilled from the view.
            SaveFiltersStack(vm, fs, false, false);
            return GetDisplayViewModel(vm, fs, 0, Count);
        }

        [NonAction]
        private DisplayViewModel FirstReadFilterMoving(
            string Name, ViewTypeModel Type, ViewOwnerModel OwnerType, string OwnerName, string Group, int Count, bool Next, bool Clear = false)
        {
            ViewModel vm = new ViewModel()
            {
                Name = Name,
                OwnerName = OwnerName,
                ViewType = Type,
                OwnerType = OwnerType,
                Group = Group ?? ""
            };
            // Clear, Next and Prev act on the stack's filter history, and CurrentFilter then
            // reflects the chosen entry.
            FiltersStack fs = HttpContext.Session.Get<FiltersStack>(FILTERS_STACK_KEY);
            if (Clear)
            {
                fs.Clear();
            }
            else if (Next)
            {
                fs.Next();
            }
            else
            {
                fs.Prev();
            }
            SaveFiltersStack(vm, fs);
            return GetDisplayViewModel(vm, fs, 0, Count);
        }

        [NonAction]
        private DisplayViewModel FirstReadFilterRelated(string Name, ViewTypeModel Type, ViewOwnerModel OwnerType, string OwnerName, string ID, int Count)
        {
            ViewModel vm = new ViewModel()
            {
                Name = Name,
                OwnerName = OwnerName,
                ViewType = Type,
                OwnerType = OwnerType
            };
            // int.Parse throws on an ID that is not an integer. AddWithoutHistory applies the
            // filter without recording a history step.
            FiltersStack fs = HttpContext.Session.Get<FiltersStack>(FILTERS_STACK_KEY);
            // The related rows share ParentCallID with the chosen row. The value comes from the
            // manager and is inserted into the filter text unquoted.
            fs.AddWithoutHistory(string.Format("ParentCallID={0}", tariscopeViewsManager.GetParentCallID(int.Parse(ID))));
            SaveFiltersStack(vm, fs);
            return GetDisplayViewModel(vm, fs, 0, Count);
        }

        [NonAction]
        private DisplayViewModel FirstReadRecharge(string Name, ViewTypeModel Type, ViewOwnerModel OwnerType, string OwnerName, string Group, string IDs, int Count, bool All, bool Delete = false)
        {
            ViewModel vm = new ViewModel()
            {
                Name = Name,
                OwnerName = OwnerName,
                ViewType = Type,
                OwnerType = OwnerType,
                Group = Group
            };
            FiltersStack fs = HttpContext.Session.Get<FiltersStack>(FILTERS_STACK_KEY);
            // Stored before the data change so the stack is seeded, and the page read at the end
            // uses the same state.
            SaveFiltersStack(vm, fs);
            // Delete comes first, then All, then the selected-IDs recharge. IDs is passed to the
            // data manager as the raw comma-separated string.
            if (Delete)
            {
                tariscopeViewDataManager.DeleteRows(IDs);
            }
            else if (All)
            {
                List<object[]> rows = null;
                try
                {
                    // Reads only the ID column of all rows matching the current filter, with the
                    // fixed arguments true and false, to get every id to recharge.
                    rows = tariscopeViewsManager.Read(vm, fs.CurrentFilter, new List<string> { "ID" }, null, null, null, null, true, false).Rows;
                    if (rows != null && rows.Count > 0)
                    {
                        // Ids are joined with commas. Example: rows 5, 9 and 12 give "5,9,12".
                        string Convert = string.Join(",", rows.Select(item => item[0]));
                        tariscopeViewDataManager.RechargeRows(Convert);
                    }
                    else
                    {
                        LogHelper.WriteStatus(User, this, "Cannot get a list of IDs to recharge. List is " + (rows == null ? "null." : "empty."));
                    }
                }
                catch
                {
                    LogHelper.WriteStatus(User, this, "Cannot get a list of IDs to recharge. List is " + (rows == null ? "null." : "empty."));
                }
            }
            else
            {
                tariscopeViewDataManager.RechargeRows(IDs);
            }
            return GetDisplayViewModel(vm, fs, 0, Count);
        }

        [NonAction]
        private DisplayViewModel FirstUpdateCategory(
            string Name, ViewTypeModel Type, ViewOwnerModel OwnerType, string OwnerName, string Group,
            string IDs, int Count, int Category, bool All)
        {
            ViewModel vm = new ViewModel()
            {
                Name = Name,
                OwnerName = OwnerName,
                ViewType = Type,
                OwnerType = OwnerType,
                Group = Group
            };
            FiltersStack fs = HttpContext.Session.Get<FiltersStack>(FILTERS_STACK_KEY);
            SaveFiltersStack(vm, fs);
            if (All)
            {
                List<object[]> rows = null;
                try
                {
                    rows = tariscopeViewsManager.Read(vm, fs.CurrentFilter, new List<string> { "ID" }, null, null, null, null, true, false).Rows;
                    if (rows != null && rows.Count > 0)
                    {
                        // The ids are joined and split again, then parsed as long. Values that do
                        // not parse are dropped without notice.
                        string Convert = string.Join(",", rows.Select(item => item[0]));
                        var CIDs = Convert.Split(',');
                        var lstCIDs = new List<long>();
                        foreach (var CID in CIDs)
                        {
                            if (long.TryParse(CID, out long parsedCID))
                            {
                                lstCIDs.Add(parsedCID);
                            }
                        }
                        callsManager.SetCallCategory(lstCIDs, Category);
                    }
                    else
                    {
                        LogHelper.WriteStatus(User, this, "Cannot get a list of IDs to update the category. List is " + (rows == null ? "null." : "empty."));
                    }
                }
                catch
                {
                    LogHelper.WriteStatus(User, this, "Cannot get a list of IDs to update the category. List is " + (rows == null ? "null." : "empty."));
                }
            }
            else
            {
                // Example: IDs "5,x,7" give [5, 7]. An empty IDs string gives an empty list,
                // because "" does not parse.
                var CIDs = IDs.Split(',');
                var lstCIDs = new List<long>();
                foreach (var CID in CIDs)
                {
                    if (long.TryParse(CID, out long parsedCID))
                    {
                        lstCIDs.Add(parsedCID);
                    }
                }
                callsManager.SetCallCategory(lstCIDs, Category);
            }
            return GetDisplayViewModel(vm, fs, 0, Count);
        }

        [NonAction]
        private DisplayViewModel FirstReadNumbers(string Name, ViewTypeModel Type, ViewOwnerModel OwnerType, string OwnerName, string Group, string NumbersStr, int Count)
        {
            ViewModel vm = new ViewModel()
            {
                Name = Name,
                OwnerName = OwnerName,
                ViewType = Type,
                OwnerType = OwnerType,
                Group = Group
            };
            FiltersStack fs = HttpContext.Session.Get<FiltersStack>(FILTERS_STACK_KEY);
            if (!string.IsNullOrEmpty(NumbersStr))
            {
                // Empty entries are dropped. Example: "101,,102" gives the two entries 101 and
                // 102.
                string[] numbersArr = NumbersStr.Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries);
                // x.GetType() is always string here, so each number is quoted. Example: 101,102
                // gives '101','102' and the filter (NumberA in ('101','102') or NumberB in
                // ('101','102')).
                NumbersStr = string.Join(",", numbersArr.Select(x => ConvertValue(x.GetType(), x)));
                fs.Add($"(NumberA in ({NumbersStr}) or NumberB in ({NumbersStr}))");
            }
            SaveFiltersStack(vm, fs);
            return GetDisplayViewModel(vm, fs, 0, Count);
        }

        [NonAction]
        private DisplayViewModel FirstReadDateFilter(ViewGlobalFilter gf, string Name,
                                                     ViewTypeModel Type, ViewOwnerModel OwnerType, string OwnerName, string Group, int Count)
        {
            ViewModel vm = new ViewModel()
            {
                Name = Name,
                OwnerName = OwnerName,
                ViewType = Type,
                OwnerType = OwnerType,
                Group = Group
            };
            FiltersStack fs = HttpContext.Session.Get<FiltersStack>(FILTERS_STACK_KEY);
            // Calls views get their period SQL from ToSql_Calls. All other view types use
            // ToSql_IP. The period number is cast to CallsViewPeriod.
            string filter = vm.ViewType == ViewTypeModel.Calls ?
                        ((CallsViewPeriod)gf.Period).ToSql_Calls(gf.Year, gf.Month, gf.GetFrom, gf.GetTo) :
                        ((CallsViewPeriod)gf.Period).ToSql_IP(gf.Year, gf.Month, gf.GetFrom, gf.GetTo);
            // Added with history, so Prev can step back to the state before the date filter.
            fs.Add(filter);
            SaveFiltersStack(vm, fs);
            return GetDisplayViewModel(vm, fs, 0, Count);
        }

        /// <summary>
        /// Fills empty parts of the stack from the view's stored definition, writes the stack to
        /// the session, and sets the ViewBag history values for the table view. Parts that already
        /// have entries are left as they are.
        /// </summary>
        [NonAction]
        private void SaveFiltersStack(ViewModel vm, FiltersStack fs, bool LoadSorting = true, bool LoadGrouping = true)
        {
            // A null stack is replaced by a new one. The caller's own reference is not updated,
            // but the new stack is what gets stored in the session.
            if (fs == null)
            {
                fs = new FiltersStack();
            }
            // No field selection yet: the view's visible fields are used, in the view's order.
            if (fs.Fields.Count == 0)
            {
                tariscopeViewsManager.GetFileds(vm).ForEach(x =>
                {
                    if (x.Visible)
                    {
                        fs.Fields.Add(x.Name);
                    }
                });
            }
            // Sorting is seeded from fields flagged SortedBy, with true meaning ascending.
            // LoadSorting false skips this.
            if (LoadSorting && fs.Sorting.Count == 0)
            {
                tariscopeViewsManager.GetFileds(vm).ForEach(x =>
                {
                    if (x.SortedBy)
                    {
                        fs.Sorting.Add(x.Name, x.SortedDirection == SortDirection.Asc);
                    }
                });
            }
            // Only fields whose function is exactly Grouped are seeded. Other group functions in
            // the view are not copied into the stack.
            if (LoadGrouping && fs.Grouping.Count == 0)
            {
                tariscopeViewsManager.GetFileds(vm).ForEach(x =>
                {
                    if (x.Grouping == GroupFunction.Grouped)
                    {
                        fs.Grouping.Add(x.Name, x.Grouping);
                    }
                });
            }
            // The session holds a serialized copy, so changes to fs after this call are lost
            // unless it is saved again.
            HttpContext.Session.Set(FILTERS_STACK_KEY, fs);
            ViewBag.Current = fs.CurrentIndex;
            ViewBag.Count = fs.FiltersCount;
        }

        /// <summary>
        /// Reads a page using the stack's state. A blank filter and an empty field list are passed
        /// as null, and missing sorting or grouping as empty dictionaries.
        /// </summary>
        [NonAction]
        private DisplayViewModel GetDisplayViewModel(ViewModel vm, FiltersStack fs, int Start, int Count)
        {
            var ViewRowLimit = tariscopeViewsManager.GetRowLimit(vm);
            // The view's row limit caps the page unless it is 0 or disabled. Example: Count 1000
            // with limit 500 reads 500 rows. With the limit disabled it reads 1000.
            ViewRowLimit = ViewRowLimit == 0 || fs.DisabledRowLimit ? Count : Math.Min(Count, ViewRowLimit);
            return tariscopeViewsManager.Read(vm,
                string.IsNullOrWhiteSpace(fs.CurrentFilter) ? null : fs.CurrentFilter,
                fs.Fields == null || fs.Fields.Count == 0 ? null : fs.Fields,
                fs.Sorting ?? new Dictionary<string, bool>(),
                fs.Grouping ?? new Dictionary<string, GroupFunction>(),
                Start,
                ViewRowLimit);
        }

        #region Operator's roles - Auxiliary methods			

        /// <summary>
        /// Replaces raw values in known id columns with localized display text, for export. The
        /// rows of the model passed in are changed in place, and the same object is returned.
        /// </summary>
        [NonAction]
        DisplayViewModel ReplaceIdsToNames(DisplayViewModel origin)
        {
            // IndexOf returns -1 when the column is not in the result. Such columns are skipped
            // for every row.
            int PBXIDIdx = origin.RowsID.IndexOf("PBXID");
            int CallDirectionIdx = origin.RowsID.IndexOf("CallDirection");
            int CallTypeIdx = origin.RowsID.IndexOf("CallType");
            int RecTypeIdx = origin.RowsID.IndexOf("RecType");
            int ReleaseCause = origin.RowsID.IndexOf("ReleaseCause");
            int NodeId = origin.RowsID.IndexOf("NodeId");
            int CategoryID = origin.RowsID.IndexOf("CategoryID");

            foreach (object[] row in origin.Rows)
            {
                if (PBXIDIdx >= 0)
                {
                    // Each column has its own lookup key, lower-case, which picks the translation
                    // table used by GetLocalizedCallViewField.
                    row[PBXIDIdx] = TariscopeViewHelper.GetLocalizedCallViewField("pbxid", row[PBXIDIdx]);
                }
                if (CallDirectionIdx >= 0)
                {
                    row[CallDirectionIdx] = TariscopeViewHelper.GetLocalizedCallViewField("calldirection", row[CallDirectionIdx]);
                }
                if (CallTypeIdx >= 0)
                {
                    row[CallTypeIdx] = TariscopeViewHelper.GetLocalizedCallViewField("calltype", row[CallTypeIdx]);
                }
                if (RecTypeIdx >= 0)
                {
                    row[RecTypeIdx] = TariscopeViewHelper.GetLocalizedCallViewField("rectype", row[RecTypeIdx]);
                }
                if (ReleaseCause >= 0)
                {
                    row[ReleaseCause] = TariscopeViewHelper.GetLocalizedCallViewField("releasecause", row[ReleaseCause]);
                }
                if (NodeId >= 0)
                {
                    row[NodeId] = TariscopeViewHelper.GetLocalizedCallViewField("nodeid", row[NodeId]);
                }
                if (CategoryID >= 0)
                {
                    row[CategoryID] = TariscopeViewHelper.GetLocalizedCallViewField("categoryid", row[CategoryID]);
                }
            }
            return origin;
        }
        #endregion
    }
}
