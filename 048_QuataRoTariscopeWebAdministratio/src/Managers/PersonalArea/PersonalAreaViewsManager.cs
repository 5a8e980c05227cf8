/*
 * Loads, builds and saves per-owner grid views for a personal area and runs them against the
 * database to produce display models. The public Read builds a fresh view for the model's view
 * type. ReadFromFile looks up the owner's saved view by name and reapplies its stored visible
 * fields, sorting and grouping. When no saved view matches, ReadFromFile creates a default view,
 * writes it to the owner's XML file and reads that. Every read ends in the private Read, which
 * adjusts the view in place, runs its query through GetData and fills the column, sort, group and
 * hidden-field lists. Save applies the same settings to a new view and replaces the owner's XML
 * file.
 */
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using QuataRo.Shared.Extensions;
using QuataRo.Tariscope.WebAdministration.Settings;
using QuataRo.Tariscope.WebAdministration.TariscopeViews.Helpers;
using QuataRo.Tariscope.WebAdministration.TariscopeViews.Managers;
using QuataRo.Tariscope.WebAdministration.TariscopeViews.Models;

namespace QuataRo.Tariscope.WebAdministration.Managers.Managers.PersonalArea
{
    public class PersonalAreaViewsManager
    {
        /// <summary>
        /// Passed as the extra argument to TariscopeViewCreator.CreateView for IPTraffic views and
        /// in Save; Calls views are created without it.
        /// </summary>
        string userId;
        /// <summary>
        /// Finds the owner's personal view whose Name equals model.Name and maps each of its fields
        /// to a ViewFieldModel carrying visibility, sort state and group function; Calls and
        /// IPTraffic map the same way, and any other view type returns null.
        /// </summary>
        public List<ViewFieldModel> GetFileds(ViewModel model)
        {
            var currentView = TariscopeViewLoader.EnumerateForPersonal(model.OwnerName).FirstOrDefault(x => x.Name == model.Name); ;
            switch (model.ViewType)
            {
                case ViewTypeModel.Calls:
                    return TariscopeViewLoader.Read(currentView).Fields.Select(field => new ViewFieldModel
                    {
                        Name = field.FullName,
                        DisplayName = field.DisplayName,
                        DataType = field.DataType,
                        Visible = field.Visible,
                        SortedBy = field.IsSortedBy,
                        SortedDirection = field.SortDirection,
                        Grouping = field.GetGroupFunction(),
                    }).ToList();
                case ViewTypeModel.IPTraffic:
                    return TariscopeViewLoader.Read(currentView).Fields.Select(field => new ViewFieldModel
                    {
                        Name = field.FullName,
                        DisplayName = field.DisplayName,
                        DataType = field.DataType,
                        Visible = field.Visible,
                        SortedBy = field.IsSortedBy,
                        SortedDirection = field.SortDirection,
                        Grouping = field.GetGroupFunction(),
                    }).ToList();
            }
            return null;
        }

        /// <summary>
        /// Returns 1000 whatever the model; every CreateView call except the one in Save takes its
        /// row limit from here.
        /// </summary>
        public int GetRowLimit(ViewModel model)
        {
            return 1000;
        }

        /// <summary>
        /// Builds a fresh view of the model's type with Filter and the 1000-row limit, then hands
        /// it with the other settings to the private Read; any view type other than Calls or
        /// IPTraffic returns null.
        /// </summary>
        public DisplayViewModel Read(ViewModel model, string Filter = null, List<string> Fields = null, Dictionary<string, bool> Sorting = null, Dictionary<string, GroupFunction> Grouping = null, int? Start = null, int? Stop = null, bool IsNoLimit = false)
        {
            switch (model.ViewType)
            {
                case ViewTypeModel.Calls:
                    return Read(TariscopeViewCreator.CreateView(model.ViewType, Filter, GetRowLimit(model)), Filter, Fields, Sorting, Grouping, Start, Stop, IsNoLimit);
                case ViewTypeModel.IPTraffic:
                    return Read(TariscopeViewCreator.CreateView(model.ViewType, Filter, GetRowLimit(model), userId), Filter, Fields, Sorting, Grouping, Start, Stop, IsNoLimit);

            }
            return null;
        }

        /// <summary>
        /// Reads the owner's saved view named model.Name with its own settings, or creates and
        /// saves a default one when no name matches; only the first matching name is used.
        /// </summary>
        public DisplayViewModel ReadFromFile(ViewModel model, string Filter, int? Start = null, int? Stop = null, bool IsNoLimit = false)
        {

            foreach (var item in TariscopeViewLoader.EnumerateForPersonal(model.OwnerName))
            {
                if (item.Name == model.Name)
                {
                    var view = TariscopeViewLoader.Read(item);
                    var constFilter = view.ConstantFilter;
                    // The constant filter is appended with AND, so Filter "X" and constant filter
                    // "Y" give "X AND Y"; sorting maps each sorted field name to true for
                    // ascending, and grouping keeps only fields whose group function isn't
                    // Default. A name repeated in SortedFieldNames makes ToDictionary throw, and a
                    // sorted name with no field makes First throw.
                    var display = Read(view, string.IsNullOrEmpty(view.ConstantFilter) ? Filter : Filter + " AND " + view.ConstantFilter, view.Fields.Where(x => x.Visible).Select(x => x.FullName).ToList(), view.SortedFieldNames.ToDictionary(x => x, y => view.Fields.First(z => z.FullName == y).SortDirection == SortDirection.Asc),
                        view.Fields.Where(x => x.GroupFunction != GroupFunction.Default).ToDictionary(x => x.FullName, y => y.GroupFunction), Start, Stop, IsNoLimit);
                    // The private Read clears view.ConstantFilter, so the saved constant filter is
                    // put back on the result here for the caller.
                    display.Filter = constFilter;
                    return display;
                }
            }
            // No saved view matched: a default view with an empty filter is built so that it can
            // be written to disk and found by name on the next call.
            FilterGridView currentView;
            switch (model.ViewType)
            {
                case ViewTypeModel.Calls:
                    currentView = TariscopeViewCreator.CreateView(model.ViewType, string.Empty, GetRowLimit(model));
                    break;
                case ViewTypeModel.IPTraffic:
                    currentView = TariscopeViewCreator.CreateView(model.ViewType, string.Empty, GetRowLimit(model), userId);
                    break;
                default: return null;
            }
            // For owner O and view name N this gives PersonalAreaViewsPath/O/N.xml, the same path
            // Save writes to.
            var viewPath = Path.Combine(TariscopeSettings.PersonalAreaViewsPath, model.OwnerName, model.Name) + ".xml";
            TariscopeViewCreator.SaveView(model.OwnerName, currentView.Name, currentView.ToXml(), viewPath);
            // Only Filter is passed, so the new view keeps its default visibility, sorting and
            // grouping.
            return Read(currentView, Filter);
        }

        /// <summary>
        /// Changes the given view in place and then queries with it, so the caller's view keeps the
        /// applied visibility, order, sorting and grouping afterwards.
        /// </summary>
        private DisplayViewModel Read(FilterGridView view, string Filter = null, List<string> Fields = null, Dictionary<string, bool> Sorting = null, Dictionary<string, GroupFunction> Grouping = null, int? start = null, int? stop = null, bool nolimit = false)
        {
            if (nolimit)
            {
                view.RowLimit = 0;
            }

            if (Fields != null)
            {
                // Every field is hidden first so only names in Fields end up visible; names with
                // no matching field are skipped, and Reorder then arranges the fields by the list.
                view.Fields.ForEach(x => x.Visible = false);
                foreach (var item in Fields)
                {
                    var field = view.Fields.FirstOrDefault(x => x.FullName == item);
                    if (field.IsNotNull())
                        field.Visible = true;
                }
                view.Fields.Reorder(Fields);
            }
            // Sorting is reset even when Sorting is null, so a call without it yields an unsorted
            // view; sort priority follows the dictionary's enumeration order.
            view.Fields.ForEach(x => x.IsSortedBy = false);
            view.SortedFieldNames = new List<string>();
            if (Sorting != null)
            {
                foreach (var item in Sorting)
                {
                    var field = view.Fields.FirstOrDefault(x => x.FullName == item.Key);
                    if (field.IsNotNull())
                    {
                        field.IsSortedBy = true;
                        field.SortDirection = item.Value ? SortDirection.Asc : SortDirection.Desc;
                        view.SortedFieldNames.Add(field.FullName);
                    }
                }
            }

            if (Grouping != null)
            {

                // Group functions are reset only when Grouping is given; a null Grouping keeps the
                // view's own groups.
                view.Fields.ForEach(x => x.SetGroupFunction(GroupFunction.Default));

                foreach (var item in Grouping)
                {
                    var field = view.Fields.FirstOrDefault(x => x.FullName == item.Key);
                    if (field.IsNotNull())
                    {
                        field.SetGroupFunction(item.Value);
                    }
                }
            }

            // Cleared so that only Filter reaches GetQuery; ReadFromFile has already merged the
            // constant filter into Filter.
            view.ConstantFilter = null;
           
            var query = view.GetQuery(Filter, start, stop);
            var model = (GetData(query)).ToDisplayViewModel();

            model.Columns = new List<string>();

            // Column headers are the display names of fields that are visible or AlwaysInclude, in
            // field order.
            foreach (var field in view.Fields)
            {
                if (field.Visible || field.AlwaysInclude)
                {
                    model.Columns.Add(field.DisplayName);
                }
            }

            model.RowsSort = new Dictionary<string, bool>();

            // RowsSort is keyed by FullName and holds only included, sorted fields; true means
            // ascending.
            foreach (var field in view.Fields)
            {
                if (field.Visible || field.AlwaysInclude)
                {
                    if (field.IsSortedBy)
                    {
                        model.RowsSort.Add(field.FullName, field.SortDirection == SortDirection.Asc);
                    }
                }
            }

            model.RowsGroup = new Dictionary<string, string>();

            // RowsGroup stays empty unless at least one field is Grouped; otherwise every included
            // field gets its group function text.
            if (view.Fields.Any(x => x.GroupFunction == GroupFunction.Grouped))
            {
                foreach (var field in view.Fields)
                {
                    if (field.Visible || field.AlwaysInclude)
                    {
                        model.RowsGroup.Add(field.FullName, field.GetGroupFunction().GetText());
                    }
                }
            }

            model.ExtraHide = new List<string>();

            // ExtraHide lists, by ShortName, fields that AlwaysInclude brings into the columns
            // although they are not visible.
            foreach (var field in view.Fields)
            {
                if (!field.Visible && field.AlwaysInclude)
                {
                    model.ExtraHide.Add(field.ShortName);
                }
            }

            return model;
        }

        /// <summary>
        /// Runs the query on its own connection and loads the whole result into a DataTable before
        /// the connection is disposed; CommandTimeout 0 lets the command wait indefinitely.
        /// </summary>
        private DataTable GetData(string query)
        {
            using (var connection = TariscopeSettings.Connection.GetConnection())
            {
                var command = connection.CreateCommand();
                command.CommandText = query;
                command.CommandTimeout = 0;
                using (var reader = command.ExecuteReader())
                {
                    var table = new DataTable();
                    table.Load(reader);
                    return table;
                }
            }
        }


        /// <summary>
        /// Builds a new view from filter, rowLimit and userId, names it for the owner, applies
        /// fields, sorting and grouping as the private Read does, and replaces the owner's XML
        /// file.
        /// </summary>
        public void Save(ViewModel model, string filter, int rowLimit, List<string> Fields = null, Dictionary<string, bool> Sorting = null, Dictionary<string, GroupFunction> Grouping = null, string Numbers = null)
        {
            var currentView = TariscopeViewCreator.CreateView(model.ViewType, filter, rowLimit, userId);
            currentView.Owner = model.OwnerName;
            currentView.Name = model.Name;

            if (Fields != null)
            {
                currentView.Fields.ForEach(x => x.Visible = false);
                foreach (var item in Fields)
                {
                    var field = currentView.Fields.FirstOrDefault(x => x.FullName == item);
                    if (field.IsNotNull())
                        field.Visible = true;
                }
                currentView.Fields.Reorder(Fields);
            }

            currentView.Fields.ForEach(x => x.IsSortedBy = false);
            currentView.SortedFieldNames = new List<string>();
            if (Sorting != null)
            {
                foreach (var item in Sorting)
                {
                    var field = currentView.Fields.FirstOrDefault(x => x.FullName == item.Key);
                    if (field.IsNotNull())
                    {
                        field.IsSortedBy = true;
                        field.SortDirection = item.Value ? SortDirection.Asc : SortDirection.Desc;
                        currentView.SortedFieldNames.Add(field.FullName);
                    }
                }
            }

            if (Grouping != null)
            {

                currentView.Fields.ForEach(x => x.SetGroupFunction(GroupFunction.Default));

                foreach (var item in Grouping)
                {
                    var field = currentView.Fields.FirstOrDefault(x => x.FullName == item.Key);
                    if (field.IsNotNull())
                    {
                        field.SetGroupFunction(item.Value);
                    }
                }
            }
            var viewPath = Path.Combine(TariscopeSettings.PersonalAreaViewsPath, model.OwnerName, model.Name) + ".xml";
            // File.Delete raises no error when the file is absent, so a first save works, but it
            // throws when the owner's folder does not exist.
            File.Delete(viewPath);
            TariscopeViewCreator.SaveView(currentView.Owner, currentView.Name, currentView.ToXml(), viewPath);
        }
    }
}
