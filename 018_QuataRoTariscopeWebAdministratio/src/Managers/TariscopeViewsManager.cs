/*
 * Manages saved grid views kept as files in a standard area, a shared folder and per-user folders
 * with optional group subfolders. It lists, opens, edits, copies, moves, shares and deletes them,
 * and turns a view plus caller overrides into SQL that it runs against the database. Most view
 * operations first find the file by enumerating the location that the model's OwnerType selects
 * and matching the file Name, then hand it to ReadforEdit, Read or ReadForSQL. The BuildSQLFor
 * methods turn edit forms into WHERE conditions, combining form parts, a named base filter and,
 * for non-administrators, allowed node and PBX limits. A cookie keeps each user's recently opened
 * views as JSON; GetLast reads it and AddLast and EditLast rewrite it. Further methods provide
 * lookup dictionaries, access-filtered department, device and gateway trees, duplicate-call
 * counting and deletion through a global temporary table, and a four-column export of the view
 * list.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using Microsoft.AspNetCore.Http;
using Microsoft.Data.SqlClient;
using Newtonsoft.Json;
using QuataRo.Shared.Components;
using QuataRo.Shared.Components.DAL;
using QuataRo.Shared.Extensions;
using QuataRo.Shared.Logger;
using QuataRo.Tariscope.Common;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Export;
using QuataRo.Tariscope.WebAdministration.Models.Account;
using QuataRo.Tariscope.WebAdministration.Settings;
using QuataRo.Tariscope.WebAdministration.TariscopeViews.Extensions;
using QuataRo.Tariscope.WebAdministration.TariscopeViews.Helpers;
using QuataRo.Tariscope.WebAdministration.TariscopeViews.Models;

namespace QuataRo.Tariscope.WebAdministration.TariscopeViews.Managers
{
    /// <summary>
    /// Keeps no database state between calls: each query method opens its own connection from
    /// TariscopeSettings.Connection inside a using block, so the connection is closed when the
    /// method returns. Besides the fixed arrays, the instance state is NoFilterString,
    /// ViewsForExport and the export Format and Style.
    /// </summary>
    public class TariscopeViewsManager : IExport, ITariscopeExportTable
    {
        #region Constants
        /// <summary>
        /// Property key in the database Properties store for how many recently opened views to
        /// remember. GetHistorySize reads it, and when reading or parsing fails it writes the value
        /// 5 under this key.
        /// </summary>
        private const string WEB_VIEW_HISTORY_SIZE = "WebViewLastOpenedSize";
        #endregion

        #region Fields
        /// <summary>
        /// Words that CheckSQLFilter forbids in a user-supplied filter. They are matched as
        /// substrings anywhere in the text, ignoring case under the current culture, before the
        /// filter is ever executed.
        /// </summary>
        private readonly string[] SQL_CUSTOM_FILTER_RESTRICTED_KEYWORDS = new string[]
        {
            "UPDATE", "INSERT", "DELETE", "DROP", "ALTER", "CREATE"
        };

        /// <summary>
        /// Half-open month range appended by BuildSQLForFindDublicates. The lower bound is the
        /// first day of the chosen month and the exclusive upper bound is the first day of the next
        /// month, both printed as yyyyMMdd. For month 12, AddMonths rolls the upper bound into
        /// January of the following year.
        /// </summary>
        private const string SQL_FD_DATE_FORMAT = " AND (CallDateTime>='{0:yyyyMMdd}' AND CallDateTime<'{1:yyyyMMdd}')";
        /// <summary>
        /// Restricts calls to PBXs that belong to node {0}; appended only when NodeID is positive.
        /// </summary>
        private const string SQL_FD_NODE_FORMAT = " AND PbxId IN (SELECT ID FROM dbo.PBXs WHERE NodeID={0})";
        /// <summary>
        /// Keeps calls where abonent {0} is on either side, originating or receiving; appended only
        /// when AbonentID is positive.
        /// </summary>
        private const string SQL_FD_ABONENT_FORMAT = " AND (FromAbonentID={0} OR ToAbonentID={0})";
        /// <summary>
        /// First step of duplicate handling. Among the viCalls rows matching condition {0}, rows
        /// that agree on PBXID, Originator, Terminator, DialNumber, CallDateTime and CallSeconds
        /// form one group, and only the smallest ID of each group goes into the global temporary
        /// table ##{1}, which is then indexed on ID. Every ID that matches {0} but is absent from
        /// ##{1} is therefore a duplicate; for three identical rows with IDs 7, 9 and 12, only 7
        /// survives.
        /// </summary>
        private const string SQL_FD_QUERY = "SELECT MIN(ID) AS ID INTO ##{1} FROM (SELECT ID, PBXID, Originator, Terminator, DialNumber, CallDateTime, CallSeconds FROM dbo.viCalls WHERE {0}) AS A GROUP BY PBXID, Originator, Terminator, DialNumber, CallDateTime, CallSeconds CREATE INDEX tmp_ID ON dbo.[##{1}] (ID);";
        /// <summary>
        /// Counts the duplicates: Calls rows matching {0} through viCalls whose ID is not one of
        /// the survivors in ##{1}. It needs the table that SQL_FD_QUERY created on the same
        /// connection.
        /// </summary>
        private const string SQL_FD_COUNT = "SELECT COUNT(ID) AS IDCount FROM dbo.Calls WHERE ID IN (SELECT ID FROM dbo.viCalls WHERE {0}) AND ID NOT IN (SELECT ID FROM ##{1});";
        /// <summary>
        /// Deletes exactly the rows that SQL_FD_COUNT would count, leaving one row per group of
        /// identical calls.
        /// </summary>
        private const string SQL_FD_DELETE = "DELETE FROM dbo.Calls WHERE ID IN (SELECT ID FROM dbo.viCalls WHERE {0}) AND ID NOT IN (SELECT ID FROM ##{1})";

        /// <summary>
        /// ID is formatted straight into the text; GetParentCallID passes an int, so only digits
        /// and a possible minus sign reach the query.
        /// </summary>
        private const string SQL_GET_PARENT_CALL_ID = "SELECT ParentCallID FROM Calls WHERE ID={0}";

        /// <summary>
        /// Header texts of the exported view list, indexed by column number in GetColumnName. Their
        /// order matches the cases of GetCellText, and their count matches the fixed ColumnsCount
        /// of 4.
        /// </summary>
        public string[] ColumnHeaders = new string[]
        {
            "Name", "Type", "Owner", "Last modify date"
        };

        /// <summary>
        /// Lists the numbers seen in a view: the first half takes the originating number and
        /// abonent, the second the receiving number and abonent, and UNION merges them without
        /// duplicate rows. {0} is filled in both halves with the same text. GetViewNumbers makes
        /// that text either empty or start with AND, so it extends the existing WHERE.
        /// </summary>
        private const string SQL_GET_VIEW_NUMBERS = "Select NumberA as Number, FromAbonent as [Name], FromAbonentID as ID from viCalls where FromAbonent is not null {0} Union Select NumberB as Number, ToAbonent, ToAbonentID from viCalls where ToAbonent is not null {0}";
        #endregion

        #region Properties

        /// <summary>
        /// Display name of the placeholder entry that means no filter. LoadFilter puts it at the
        /// top of the list, and LoadSQLFilter returns an empty condition for it. Both compare names
        /// against it, so it should be set before they are used.
        /// </summary>
        public string NoFilterString { get; set; }
        /// <summary>
        /// Views listed by the export interface. RowsCount and GetCellText read it directly, so it
        /// must be assigned before an export starts, since its default is null.
        /// </summary>
        public List<ViewModel> ViewsForExport { get; set; } = null;

        #endregion

        #region Methods

        /// <summary>
        /// Builds a regex character class from every character the platform forbids in file names
        /// or paths, escaped so regex metacharacters stay literal, and replaces each such character
        /// with an underscore. For example, a/b becomes a_b, since the slash is forbidden on every
        /// platform. The forbidden set comes from the operating system, so the same input can give
        /// different results on Windows and Linux.
        /// </summary>
        public string RemoveIllegalSymbols(string Str)
        {
            var invalids = new string(Path.GetInvalidFileNameChars()) + new string(Path.GetInvalidPathChars());
            var r = new Regex(string.Format("[{0}]", Regex.Escape(invalids)));
            return r.Replace(Str, "_");
        }

        /// <summary>
        /// Reads the ParentCallID of call ID, looking only at the first row because the loop
        /// returns on its first pass. It returns 0 both when no call has that ID and when GetInt64
        /// throws, for example on a NULL value, so callers cannot tell these cases from a stored 0.
        /// </summary>
        public long GetParentCallID(int ID)
        {
            using (var cn = TariscopeSettings.Connection.GetConnection())
            {
                var cmd = MSSQL.NewQuery(cn, string.Format(SQL_GET_PARENT_CALL_ID, ID), 30);
                using (var dr = cmd.ExecuteReader())
                {
                    while (dr.Read())
                    {
                        try
                        {
                            return dr.GetInt64(0);
                        }
                        catch (Exception)
                        {
                            return 0;
                        }
                    }
                }
                return 0;
            }
        }

        /// <summary>
        /// Removes duplicate calls matching the WHERE condition sql, normally text built by
        /// BuildSQLForFindDublicates. The random name is the extension-free part of a random file
        /// name, made only of letters and digits, which keeps concurrent runs apart. Both
        /// statements run on one connection because the DELETE refers to the global temporary table
        /// that the first statement creates. The method returns whatever SimpleExecute reports for
        /// the DELETE.
        /// </summary>
        public long DeleteDublicates(string sql)
        {
            string randomTableName = Path.GetFileNameWithoutExtension(Path.GetRandomFileName());
            using (var cn = TariscopeSettings.Connection.GetConnection())
            {
                cn.SimpleExecute(string.Format(SQL_FD_QUERY, sql, randomTableName));
                return cn.SimpleExecute(string.Format(SQL_FD_DELETE, sql, randomTableName));
            }
        }

        /// <summary>
        /// Counts duplicate calls matching sql without deleting them, using the same
        /// temporary-table step as DeleteDublicates on a single connection. The count query has
        /// CommandTimeout 0, which in ADO.NET means no time limit, since it scans every matching
        /// call. The result stays 0 when the reader returns no row.
        /// </summary>
        public long FindDublicates(string sql)
        {
            string randomTableName = Path.GetFileNameWithoutExtension(Path.GetRandomFileName());
            long count = 0;
            using (var cn = TariscopeSettings.Connection.GetConnection())
            {
                cn.SimpleExecute(string.Format(SQL_FD_QUERY, sql, randomTableName));

                var cmd = new SqlCommand(string.Format(SQL_FD_COUNT, sql, randomTableName), cn);
                cmd.CommandTimeout = 0;

                using (var dr = cmd.ExecuteReader())
                {
                    if (dr.Read())
                    {
                        // Only the single COUNT row is read; its value is converted through UInt32
                        // and added to the long total.
                        count += Convert.ToUInt32(dr[0]);
                    }
                }
            }
            return count;
        }

        /// <summary>
        /// Builds the condition used by FindDublicates and DeleteDublicates. FilterSourse 1 takes
        /// the saved base filter of view VM, 2 takes the named calls filter FilterName, and any
        /// other value uses no filter. An empty result becomes ID&gt;0 so the appended AND clauses
        /// still have a left operand, and parentheses stop an OR inside the base from absorbing
        /// them. Example: source 0, dates off, NodeID 3 and AbonentID 0 give (ID&gt;0) AND PbxId IN
        /// (SELECT ID FROM dbo.PBXs WHERE NodeID=3).
        /// </summary>
        public string BuildSQLForFindDublicates(bool EnabledDate, int YearNumber, int MonthNumber, int NodeID, int AbonentID, int FilterSourse, ViewModel VM, string FilterName)
        {
            string query = "";
            switch (FilterSourse)
            {
                case 1 /*Current*/: query += GetSQLFilter(VM); break;
                case 2 /*Custom*/: query += LoadSQLFilter(FilterName, ViewTypeModel.Calls); break;
            }

            if (string.IsNullOrWhiteSpace(query))
            {
                query += "ID>0";
            }
            query = "(" + query + ")";

            if (EnabledDate)
            {
                // Throws ArgumentOutOfRangeException when MonthNumber is outside 1 to 12 or
                // YearNumber is outside what DateTime accepts; both are read only when EnabledDate
                // is set.
                DateTime dt = new DateTime(YearNumber, MonthNumber, 1);
                query += string.Format(SQL_FD_DATE_FORMAT, dt, dt.AddMonths(1));
            }
            if (NodeID > 0)
            {
                query += string.Format(SQL_FD_NODE_FORMAT, NodeID);
            }
            if (AbonentID > 0)
            {
                query += string.Format(SQL_FD_ABONENT_FORMAT, AbonentID);
            }

            return query;
        }

        /// <summary>
        /// Maps abonent ID to full name for every abonent that SearchAbonent returns for an empty
        /// search text. Dictionary.Add throws ArgumentException if an ID appears twice.
        /// </summary>
        public Dictionary<int, string> GetAbonents()
        {
            Dictionary<int, string> list = new Dictionary<int, string>();

            using (SqlConnection cn = TariscopeSettings.Connection.GetConnection())
            {
                var entities = new Abonents(cn);
                List<Abonent> abonents = entities.SearchAbonent("");

                foreach (var abonent in abonents)
                {
                    list.Add(abonent.ID, abonent.FullName);
                }
            }

            return list;
        }

        /// <summary>
        /// Maps node ID to node name for every node that Nodes.Load returns; a repeated ID would
        /// make Dictionary.Add throw.
        /// </summary>
        public Dictionary<int, string> GetNodes()
        {
            Dictionary<int, string> list = new Dictionary<int, string>();

            using (SqlConnection cn = TariscopeSettings.Connection.GetConnection())
            {
                List<Node> abonents = (new Nodes(cn)).Load();

                foreach (var abonent in abonents)
                {
                    list.Add(abonent.ID, abonent.Name);
                }
            }

            return list;
        }

        /// <summary>
        /// Maps IP protocol ID to its description, one entry per loaded protocol.
        /// </summary>
        public Dictionary<int, string> GetProtocols()
        {
            Dictionary<int, string> list = new Dictionary<int, string>();

            using (SqlConnection cn = TariscopeSettings.Connection.GetConnection())
            {
                List<IPProtocol> protocols = (new IPProtocols(cn)).Load();

                foreach (var protocol in protocols)
                {
                    list.Add(protocol.ID, protocol.Description);
                }
            }

            return list;
        }

        /// <summary>
        /// Maps service ID to service name for the services that Services.Instance(cn).Load(true)
        /// returns.
        /// </summary>
        public Dictionary<int, string> GetServices()
        {
            Dictionary<int, string> list = new Dictionary<int, string>();

            using (SqlConnection cn = TariscopeSettings.Connection.GetConnection())
            {
                List<Service> protocols = Services.Instance(cn).Load(true);

                foreach (var protocol in protocols)
                {
                    list.Add(protocol.ID, protocol.Name);
                }
            }

            return list;
        }

        /// <summary>
        /// Finds the view file described by model and loads it into an edit model. Shared views are
        /// searched in the shared location, and own or other users' views in the owner's root
        /// folder or the named group folder. The returned Path is the owner's root and the group is
        /// carried separately, which is how SaveEdited later rebuilds the file name from Path,
        /// Group and Name. Standard views are never opened for editing, and a view that is not
        /// found also gives null.
        /// </summary>
        public EditAnyViewModel OpenForEdit(ViewModel model)
        {
            switch (model.OwnerType)
            {
                case ViewOwnerModel.Share:
                    foreach (var file in TariscopeViewLoader.EnumerateShared())
                    {
                        // Matching uses exact, case-sensitive string equality on the file Name, so
                        // model.Name must be the name the loader reports for the file.
                        if (file.Name == model.Name)
                        {
                            return ReadforEdit(file, TariscopeSettings.SharedViewsPath, model.Group ?? "");
                        }
                    }
                    break;
                case ViewOwnerModel.Your:
                case ViewOwnerModel.Other:
                    foreach (var file in string.IsNullOrWhiteSpace(model.Group) ? TariscopeViewLoader.EnumerateForUser(model.OwnerName)
                        : TariscopeViewLoader.EnumerateForUserInGroup(model.OwnerName, model.Group))
                    {
                        if (file.Name == model.Name)
                        {
                            return ReadforEdit(file, System.IO.Path.Combine(TariscopeSettings.RootViewsPath, model.OwnerName), model.Group ?? "");
                        }
                    }
                    break;
                case ViewOwnerModel.QuataRo:
                default: break;
            }

            return null;
        }

        /// <summary>
        /// Returns the modification date stored inside the matching view file, or null when no file
        /// matches. It searches the same locations as OpenForEdit plus the standard views. AddLast
        /// and EditLast use it to stamp history entries.
        /// </summary>
        public DateTime? GetlastEditDate(ViewModel model)
        {
            switch (model.OwnerType)
            {
                case ViewOwnerModel.Share:
                    foreach (var file in TariscopeViewLoader.EnumerateShared())
                    {
                        if (file.Name == model.Name)
                        {
                            return TariscopeViewLoader.Read(file).ModificationDate;
                        }
                    }
                    break;
                case ViewOwnerModel.Your:
                case ViewOwnerModel.Other:
                    foreach (var file in string.IsNullOrWhiteSpace(model.Group) ? TariscopeViewLoader.EnumerateForUser(model.OwnerName)
                        : TariscopeViewLoader.EnumerateForUserInGroup(model.OwnerName, model.Group))
                    {
                        if (file.Name == model.Name)
                        {
                            return TariscopeViewLoader.Read(file).ModificationDate;
                        }
                    }
                    break;
                case ViewOwnerModel.QuataRo:
                    foreach (var file in TariscopeViewLoader.EnumerateStandart())
                    {
                        if (file.Name == model.Name)
                        {
                            return TariscopeViewLoader.Read(file).ModificationDate;
                        }
                    }
                    break;
            }

            return null;
        }

        /// <summary>
        /// Returns the field models of the matching view in the order of its Fields dictionary,
        /// which ReadforEdit fills in the view's field order. The path given to ReadforEdit does
        /// not matter here, because only Fields is read from the result. Returns null when no file
        /// matches.
        /// </summary>
        public List<ViewFieldModel> GetFileds(ViewModel model)
        {
            switch (model.OwnerType)
            {
                case ViewOwnerModel.Share:
                    foreach (var file in TariscopeViewLoader.EnumerateShared())
                    {
                        if (file.Name == model.Name)
                        {
                            return ReadforEdit(file, TariscopeSettings.SharedViewsPath, model.Group ?? "").Fields.Select(item => item.Value).ToList();
                        }
                    }
                    break;
                case ViewOwnerModel.Your:
                case ViewOwnerModel.Other:
                    foreach (var file in string.IsNullOrWhiteSpace(model.Group) ? TariscopeViewLoader.EnumerateForUser(model.OwnerName)
                        : TariscopeViewLoader.EnumerateForUserInGroup(model.OwnerName, model.Group))
                    {
                        if (file.Name == model.Name)
                        {
                            return ReadforEdit(file, TariscopeSettings.SharedViewsPath, model.Group ?? "").Fields.Select(item => item.Value).ToList();
                        }
                    }
                    break;
                case ViewOwnerModel.QuataRo:
                    foreach (var file in TariscopeViewLoader.EnumerateStandart())
                    {
                        if (file.Name == model.Name)
                        {
                            return ReadforEdit(file, TariscopeSettings.SharedViewsPath, model.Group ?? "").Fields.Select(item => item.Value).ToList();
                        }
                    }
                    break;
            }

            return null;
        }

        /// <summary>
        /// Returns the constant base filter saved in the matching view, or an empty string when no
        /// file matches. BuildSQLForFindDublicates and GetViewNumbers combine it with further
        /// conditions.
        /// </summary>
        public string GetSQLFilter(ViewModel model)
        {
            switch (model.OwnerType)
            {
                case ViewOwnerModel.Share:
                    foreach (var file in TariscopeViewLoader.EnumerateShared())
                    {
                        if (file.Name == model.Name)
                        {
                            return ReadforEdit(file, TariscopeSettings.SharedViewsPath, model.Group ?? "").BaseFilter;
                        }
                    }
                    break;
                case ViewOwnerModel.Your:
                case ViewOwnerModel.Other:
                    foreach (var file in string.IsNullOrWhiteSpace(model.Group) ? TariscopeViewLoader.EnumerateForUser(model.OwnerName)
                        : TariscopeViewLoader.EnumerateForUserInGroup(model.OwnerName, model.Group))
                    {
                        if (file.Name == model.Name)
                        {
                            return ReadforEdit(file, System.IO.Path.Combine(TariscopeSettings.RootViewsPath, model.OwnerName), model.Group ?? "").BaseFilter;
                        }
                    }
                    break;
                case ViewOwnerModel.QuataRo:
                    foreach (var file in TariscopeViewLoader.EnumerateStandart())
                    {
                        if (file.Name == model.Name)
                        {
                            return ReadforEdit(file, System.IO.Path.Combine(TariscopeSettings.RootViewsPath, model.OwnerName), model.Group ?? "").BaseFilter;
                        }
                    }
                    break;
            }

            return "";
        }

        /// <summary>
        /// Returns the row limit saved in the matching view; when no view matches, 1000 is
        /// returned.
        /// </summary>
        public int GetRowLimit(ViewModel model)
        {
            switch (model.OwnerType)
            {
                case ViewOwnerModel.Share:
                    foreach (var file in TariscopeViewLoader.EnumerateShared())
                    {
                        if (file.Name == model.Name)
                        {
                            return ReadforEdit(file, TariscopeSettings.SharedViewsPath, model.Group ?? "").RowLimit;
                        }
                    }
                    break;
                case ViewOwnerModel.Your:
                case ViewOwnerModel.Other:
                    foreach (var file in string.IsNullOrWhiteSpace(model.Group) ? TariscopeViewLoader.EnumerateForUser(model.OwnerName)
                        : TariscopeViewLoader.EnumerateForUserInGroup(model.OwnerName, model.Group))
                    {
                        if (file.Name == model.Name)
                        {
                            return ReadforEdit(file, System.IO.Path.Combine(TariscopeSettings.RootViewsPath, model.OwnerName), model.Group ?? "").RowLimit;
                        }
                    }
                    break;
                case ViewOwnerModel.QuataRo:
                    foreach (var file in TariscopeViewLoader.EnumerateStandart())
                    {
                        if (file.Name == model.Name)
                        {
                            return ReadforEdit(file, System.IO.Path.Combine(TariscopeSettings.RootViewsPath, model.OwnerName), model.Group ?? "").RowLimit;
                        }
                    }
                    break;
            }

            return 1000;
        }

        /// <summary>
        /// Writes an edited view to disk and returns the model for the saved file. Old and new
        /// names are Path, Group and Name plus the type's extension. With newPath the file goes to
        /// another root and the original is kept; without it, a changed name renames the file. Each
        /// branch rebuilds the view from the default layout of its type, so fields outside that
        /// layout are dropped. Every layout field must have a key in model.Fields, or the indexer
        /// throws KeyNotFoundException.
        /// </summary>
        public ViewModel SaveEdited(EditAnyViewModel model, string newPath = null)
        {
            string newFullName, oldFullName;
            oldFullName = System.IO.Path.Combine(model.Path, model.Group ?? "", model.OldName) + model.Type.GetFileExtension();

            newFullName = System.IO.Path.Combine(newPath ?? model.Path, model.Group ?? "", model.Name) + model.Type.GetFileExtension();
            // True only for a save in place with an unchanged name; the existing target is then
            // the file itself and is overwritten rather than renamed or deleted.
            bool sameFile = string.IsNullOrWhiteSpace(newPath) && newFullName == oldFullName;

            switch (model.Type)
            {
                case ViewTypeModel.Calls:
                    {
                        // Starts from a new view of this type with the edited base filter and row
                        // limit, then copies the user filter and owner onto it.
                        FilterGridView fg = TariscopeViewCreator.CreateView(ViewTypeModel.Calls, model.BaseFilter, model.RowLimit);
                        fg.Filter = model.Filter;
                        fg.Owner = model.Owner;
                        fg.SortedFieldNames = new List<string>();
                        foreach (FilterViewField field in fg.Fields)
                        {
                            // Copies visibility, sorting and grouping settings from the edit model
                            // into the layout field. Sorted field names are collected in layout
                            // order, which decides their sort priority.
                            model.Fields[field.FullName].UpdateFilterViewField(field);
                            if (field.IsSortedBy)
                            {
                                fg.SortedFieldNames.Add(field.FullName);
                            }
                        }
                        // Puts the fields into the order of the model.Fields keys, which is the
                        // order the editor submitted them.
                        fg.Fields.Reorder(new List<string>(model.Fields.Keys));
                        // When another file already holds the target name, an indexed name is used
                        // instead. For Name Calls with Calls1.xml present, IndexedFilename returns
                        // Calls2.xml under model.Path and Group.
                        if (System.IO.File.Exists(newFullName) && !sameFile)
                        {
                            newFullName = IndexedFilename(System.IO.Path.Combine(model.Path, model.Group ?? "", model.Name), "xml");
                        }
                        // The view's internal name follows the final file name, so an indexed file
                        // and its content agree.
                        fg.Name = System.IO.Path.GetFileNameWithoutExtension(newFullName);
                        TariscopeViewCreator.SaveView(fg.Owner, fg.Name, fg.ToXml(), newFullName);
                        // The old file is deleted only after the new one is saved and only for a
                        // rename in place. An exception from SaveView therefore leaves the
                        // original, and a copy to newPath never removes it.
                        if (string.IsNullOrWhiteSpace(newPath) && !sameFile)
                        {
                            System.IO.File.Delete(oldFullName);
                        }

                        // OwnerType is decided from the saved path: Share when the path contains
                        // the shared views path, compared without case, otherwise Your.
                        return new ViewModel()
                        {
                            Name = fg.Name,
                            OwnerName = fg.Owner,
                            Group = model.Group ?? "",
                            ViewType = ViewTypeModel.Calls,
                            OwnerType = newFullName.ToLower().Contains(TariscopeSettings.SharedViewsPath.ToLower()) ? ViewOwnerModel.Share : ViewOwnerModel.Your
                        };
                    }
                // Same steps as the Calls branch, for a services view.
                case ViewTypeModel.Services:
                    {
                        FilterGridView fg = TariscopeViewCreator.CreateView(ViewTypeModel.Services, model.BaseFilter, model.RowLimit);
                        fg.Filter = model.Filter;
                        fg.Owner = model.Owner;
                        fg.SortedFieldNames = new List<string>();
                        foreach (FilterViewField field in fg.Fields)
                        {
                            model.Fields[field.FullName].UpdateFilterViewField(field);
                            if (field.IsSortedBy)
                            {
                                fg.SortedFieldNames.Add(field.FullName);
                            }
                        }
                        fg.Fields.Reorder(new List<string>(model.Fields.Keys));
                        if (System.IO.File.Exists(newFullName) && !sameFile)
                        {
                            newFullName = IndexedFilename(System.IO.Path.Combine(model.Path, model.Group ?? "", model.Name), "xml");
                        }
                        fg.Name = System.IO.Path.GetFileNameWithoutExtension(newFullName);
                        TariscopeViewCreator.SaveView(fg.Owner, fg.Name, fg.ToXml(), newFullName);
                        if (string.IsNullOrWhiteSpace(newPath) && !sameFile)
                        {
                            System.IO.File.Delete(oldFullName);
                        }

                        return new ViewModel()
                        {
                            Name = fg.Name,
                            OwnerName = fg.Owner,
                            Group = model.Group ?? "",
                            ViewType = ViewTypeModel.Services,
                            OwnerType = newFullName.ToLower().Contains(TariscopeSettings.SharedViewsPath.ToLower()) ? ViewOwnerModel.Share : ViewOwnerModel.Your
                        };
                    }
                // Same steps again, for an IP traffic view.
                case ViewTypeModel.IPTraffic:
                    {
                        FilterGridView fg = TariscopeViewCreator.CreateView(ViewTypeModel.IPTraffic, model.BaseFilter, model.RowLimit);
                        fg.Filter = model.Filter;
                        fg.Owner = model.Owner;
                        fg.SortedFieldNames = new List<string>();
                        foreach (FilterViewField field in fg.Fields)
                        {
                            model.Fields[field.FullName].UpdateFilterViewField(field);
                            if (field.IsSortedBy)
                            {
                                fg.SortedFieldNames.Add(field.FullName);
                            }
                        }
                        fg.Fields.Reorder(new List<string>(model.Fields.Keys));
                        if (System.IO.File.Exists(newFullName) && !sameFile)
                        {
                            newFullName = IndexedFilename(System.IO.Path.Combine(model.Path, model.Group ?? "", model.Name), "xml");
                        }
                        fg.Name = System.IO.Path.GetFileNameWithoutExtension(newFullName);
                        TariscopeViewCreator.SaveView(fg.Owner, fg.Name, fg.ToXml(), newFullName);
                        if (string.IsNullOrWhiteSpace(newPath) && !sameFile)
                        {
                            System.IO.File.Delete(oldFullName);
                        }

                        return new ViewModel()
                        {
                            Name = fg.Name,
                            OwnerName = fg.Owner,
                            Group = model.Group ?? "",
                            ViewType = ViewTypeModel.IPTraffic,
                            OwnerType = newFullName.ToLower().Contains(TariscopeSettings.SharedViewsPath.ToLower()) ? ViewOwnerModel.Share : ViewOwnerModel.Your
                        };
                    }
                // Types without a branch here, such as ProviderDetalization, are not saved and
                // give null.
                default: return null;
            }
        }

        /// <summary>
        /// Copies a shared view, found by model.Name directly in the shared folder, into the root
        /// folder of user userId under newName. If that name is taken, an indexed name is used;
        /// GetFileExtension(false) is passed because IndexedFilename inserts the dot itself.
        /// Returns false without changes when the shared file does not exist.
        /// </summary>
        public bool CopyView(ViewModel model, string userId, string newName)
        {
            string oldFullName = System.IO.Path.Combine(TariscopeSettings.SharedViewsPath, model.Name) + model.ViewType.GetFileExtension();
            if (System.IO.File.Exists(oldFullName))
            {
                string newFullName = System.IO.Path.Combine(TariscopeSettings.RootViewsPath, userId, newName) + model.ViewType.GetFileExtension();
                if (System.IO.File.Exists(newFullName))
                {
                    newFullName = IndexedFilename(System.IO.Path.Combine(TariscopeSettings.RootViewsPath, userId, newName), model.ViewType.GetFileExtension(false));
                }

                if (model.ViewType == ViewTypeModel.ProviderDetalization)
                {
                    // Provider detail views are copied as files unchanged. All other types are
                    // loaded and saved again, which also sets the new owner and internal name.
                    System.IO.File.Copy(oldFullName, newFullName);
                }
                else
                {
                    //загрузить вид и сохранить
                    EditAnyViewModel files = OpenForEdit(model);
                    files.Name = System.IO.Path.GetFileNameWithoutExtension(newFullName);
                    files.Owner = userId;
                    // Because newPath is given, SaveEdited keeps the shared original and writes
                    // into the user's folder, using the group from model.Group, or none when that
                    // is null.
                    SaveEdited(files, System.IO.Path.Combine(TariscopeSettings.RootViewsPath, userId));
                }

                return true;
            }
            return false;
        }

        /// <summary>
        /// Moves one of userId's views from model.Group into newGroup; an empty group name means
        /// the user's root folder. An indexed name is used when the target exists, and false is
        /// returned when the source file is missing. model.Group is combined without a null check,
        /// so Path.Combine throws ArgumentNullException when it is null.
        /// </summary>
        public bool MoveView(ViewModel model, string userId, string newGroup)
        {
            string oldFullName = System.IO.Path.Combine(TariscopeSettings.RootViewsPath, userId, model.Group, model.Name) + model.ViewType.GetFileExtension();
            if (System.IO.File.Exists(oldFullName))
            {
                string newFullName = System.IO.Path.Combine(TariscopeSettings.RootViewsPath, userId, newGroup, model.Name) + model.ViewType.GetFileExtension();
                if (System.IO.File.Exists(newFullName))
                {
                    newFullName = IndexedFilename(System.IO.Path.Combine(TariscopeSettings.RootViewsPath, userId, newGroup, model.Name), model.ViewType.GetFileExtension(false));
                }

                System.IO.File.Move(oldFullName, newFullName);
                return true;
            }
            return false;
        }

        /// <summary>
        /// Publishes a copy of the owner's view into the shared folder and leaves the owner's file
        /// in place. A name clash in the shared folder is resolved with an indexed name. Provider
        /// detail views are copied as files; other types go through OpenForEdit and SaveEdited.
        /// </summary>
        public bool ShareView(ViewModel model)
        {
            string oldFullName = System.IO.Path.Combine(TariscopeSettings.RootViewsPath, model.OwnerName, model.Group ?? "", model.Name) + model.ViewType.GetFileExtension();
            if (System.IO.File.Exists(oldFullName))
            {
                string newFullName = System.IO.Path.Combine(TariscopeSettings.SharedViewsPath, model.Name) + model.ViewType.GetFileExtension();
                if (System.IO.File.Exists(newFullName))
                {
                    newFullName = IndexedFilename(System.IO.Path.Combine(TariscopeSettings.SharedViewsPath, model.Name), model.ViewType.GetFileExtension(false));
                }

                if (model.ViewType == ViewTypeModel.ProviderDetalization)
                {
                    System.IO.File.Copy(oldFullName, newFullName);
                }
                else
                {
                    //загрузить вид и сохранить
                    EditAnyViewModel files = OpenForEdit(model);
                    files.Name = System.IO.Path.GetFileNameWithoutExtension(newFullName);
                    // Clears the group so the copy lands directly in SharedViewsPath rather than
                    // in a subfolder named after the owner's group.
                    files.Group = "";
                    SaveEdited(files, System.IO.Path.Combine(TariscopeSettings.SharedViewsPath));
                }

                return true;
            }
            return false;
        }

        /// <summary>
        /// Deletes the view file and reports whether one existed. Shared views are looked up by
        /// name in the shared folder. Every other owner type, standard views included, is looked up
        /// under RootViewsPath, OwnerName and Group.
        /// </summary>
        public bool DeleteView(ViewModel model)
        {
            string fullName = model.OwnerType == ViewOwnerModel.Share ? System.IO.Path.Combine(TariscopeSettings.SharedViewsPath, model.Name) + model.ViewType.GetFileExtension()
                : System.IO.Path.Combine(TariscopeSettings.RootViewsPath, model.OwnerName, model.Group ?? "", model.Name) + model.ViewType.GetFileExtension();
            if (System.IO.File.Exists(fullName))
            {
                System.IO.File.Delete(fullName);
                return true;
            }
            return false;
        }

        /// <summary>
        /// Finds the view file by owner type and name, then passes it to the private Read with the
        /// caller's column, sort, group, paging and limit overrides; returns null when no file
        /// matches.
        /// </summary>
        public DisplayViewModel Read(ViewModel model, string Filter = null, List<string> Fields = null, Dictionary<string, bool> Sorting = null,
            Dictionary<string, GroupFunction> Grouping = null, int? Start = null, int? Stop = null, bool IsNoLimit = false, bool forExport = false)
        {
            switch (model.OwnerType)
            {
                case ViewOwnerModel.QuataRo:
                    foreach (var file in TariscopeViewLoader.EnumerateStandart())
                    {
                        if (file.Name == model.Name)
                        {
                            return Read(file, Filter, Fields, Sorting, Grouping, Start, Stop, IsNoLimit, forExport);
                        }
                    }
                    break;
                case ViewOwnerModel.Share:
                    foreach (var file in TariscopeViewLoader.EnumerateShared())
                    {
                        if (file.Name == model.Name)
                        {
                            return Read(file, Filter, Fields, Sorting, Grouping, Start, Stop, IsNoLimit, forExport);
                        }
                    }
                    break;
                case ViewOwnerModel.Your:
                case ViewOwnerModel.Other:
                    foreach (var file in string.IsNullOrWhiteSpace(model.Group) ? TariscopeViewLoader.EnumerateForUser(model.OwnerName)
                        : TariscopeViewLoader.EnumerateForUserInGroup(model.OwnerName, model.Group))
                    {
                        if (file.Name == model.Name)
                        {
                            return Read(file, Filter, Fields, Sorting, Grouping, Start, Stop, IsNoLimit, forExport);
                        }
                    }
                    break;
                default: break;
            }
            return null;
        }

        /// <summary>
        /// Uses the same lookup as Read but returns only the SQL text built from the view and
        /// overrides, without running it. CheckSQLFilter uses it to test a filter.
        /// </summary>
        public string ReadSQL(ViewModel model, string Filter = null, List<string> Fields = null,
            Dictionary<string, bool> Sorting = null, Dictionary<string, GroupFunction> Grouping = null)
        {
            switch (model.OwnerType)
            {
                case ViewOwnerModel.QuataRo:
                    foreach (var file in TariscopeViewLoader.EnumerateStandart())
                    {
                        if (file.Name == model.Name)
                        {
                            return ReadForSQL(file, Filter, Fields, Sorting, Grouping);
                        }
                    }
                    break;
                case ViewOwnerModel.Share:
                    foreach (var file in TariscopeViewLoader.EnumerateShared())
                    {
                        if (file.Name == model.Name)
                        {
                            return ReadForSQL(file, Filter, Fields, Sorting, Grouping);
                        }
                    }
                    break;
                case ViewOwnerModel.Your:
                case ViewOwnerModel.Other:
                    foreach (var file in string.IsNullOrWhiteSpace(model.Group) ? TariscopeViewLoader.EnumerateForUser(model.OwnerName)
                        : TariscopeViewLoader.EnumerateForUserInGroup(model.OwnerName, model.Group))
                    {
                        if (file.Name == model.Name)
                        {
                            return ReadForSQL(file, Filter, Fields, Sorting, Grouping);
                        }
                    }
                    break;
                default: break;
            }
            return null;
        }

        /// <summary>
        /// Gathers the views one user may see into a ViewsCollector: standard views only for
        /// administrators, the user's own views with and without groups, all shared views, and the
        /// views of each user in OtherUsers except the caller. Every file is fully loaded to read
        /// owner, type and modification date, so the cost grows with the number of files. When
        /// search is not blank, all lists are then narrowed by Search; LastViews stays empty here.
        /// </summary>
        public ViewsCollector LoadViews(string UserEmail, bool IsAdmin, List<string> OtherUsers = null, string search = null)
        {
            ViewsCollector vc = new ViewsCollector()
            {
                StandartViews = new List<ViewModel>(),
                YourViews = new UserViewsCollectionModel(),
                SharedViews = new List<ViewModel>(),
                OtherViews = new Dictionary<string, UserViewsCollectionModel>(),
                LastViews = new List<ViewModel>()
            };

            if (IsAdmin)
            {
                foreach (FileInfoBase fileInfo in TariscopeViewLoader.EnumerateStandart())
                {
                    FilterGridView view = TariscopeViewLoader.Read(fileInfo);
                    // Standard views take their name from the file itself, not from the name
                    // stored inside the loaded view as the other lists do.
                    vc.StandartViews.Add(new ViewModel()
                    {
                        Name = fileInfo.Name,
                        OwnerName = view.Owner,
                        ViewType = view.ViewType.ToViewTypeModel(),
                        OwnerType = ViewOwnerModel.QuataRo,
                        LastEdited = view.ModificationDate,
						Group = ""
                    });
                }
            }

            foreach (FileInfoBase fileInfo in TariscopeViewLoader.EnumerateForUser(UserEmail))
            {
                FilterGridView view = TariscopeViewLoader.Read(fileInfo);
                vc.YourViews.WithoutGroups.Add(new ViewModel()
                {
                    Name = view.Name,
                    OwnerName = view.Owner,
                    ViewType = view.ViewType.ToViewTypeModel(),
                    OwnerType = ViewOwnerModel.Your,
                    LastEdited = view.ModificationDate,
					Group = ""
                });
            }

            foreach (string group in TariscopeViewLoader.EnumerateUserGroups(UserEmail))
            {
                // Group enumeration yields folder paths. The last path segment is the group name,
                // used as the dictionary key and passed to EnumerateForUserInGroup.
                string groupName = Path.GetFileName(group);
                vc.YourViews.Groups.Add(groupName, new List<ViewModel>());
                foreach (FileInfoBase fileInfo in TariscopeViewLoader.EnumerateForUserInGroup(UserEmail, groupName))
                {
                    FilterGridView view = TariscopeViewLoader.Read(fileInfo);
                    vc.YourViews.Groups[groupName].Add(new ViewModel()
                    {
                        Name = view.Name,
                        OwnerName = view.Owner,
                        ViewType = view.ViewType.ToViewTypeModel(),
                        OwnerType = ViewOwnerModel.Your,
                        LastEdited = view.ModificationDate,
						Group = groupName
                    });
                }
            }

            foreach (FileInfoBase fileInfo in TariscopeViewLoader.EnumerateShared())
            {
                FilterGridView view = TariscopeViewLoader.Read(fileInfo);
                // Shared entries leave Group unset, that is null; the lookup methods treat that as
                // an empty group through model.Group ?? "".
                vc.SharedViews.Add(new ViewModel()
                {
                    Name = view.Name,
                    OwnerName = view.Owner,
                    ViewType = view.ViewType.ToViewTypeModel(),
                    OwnerType = ViewOwnerModel.Share,
                    LastEdited = view.ModificationDate
                });
            }

            if (OtherUsers != null && OtherUsers.Count > 0)
            {
                foreach (string user in OtherUsers)
                {
                    // The caller's own views are already in YourViews, so they are not repeated
                    // among other users' views.
                    if (user == UserEmail)
                    {
                        continue;
                    }
                    // Dictionary.Add throws ArgumentException if the same user appears twice in
                    // OtherUsers.
                    vc.OtherViews.Add(user, new UserViewsCollectionModel());
                    foreach (FileInfoBase fileInfo in TariscopeViewLoader.EnumerateForUser(user))
                    {
                        FilterGridView view = TariscopeViewLoader.Read(fileInfo);
                        vc.OtherViews[user].WithoutGroups.Add(new ViewModel()
                        {
                            Name = view.Name,
                            OwnerName = view.Owner,
                            ViewType = view.ViewType.ToViewTypeModel(),
                            OwnerType = ViewOwnerModel.Other,
                            LastEdited = view.ModificationDate,
							Group = ""
                        });
                    }

                    foreach (string group in TariscopeViewLoader.EnumerateUserGroups(user))
                    {
                        string groupName = Path.GetFileName(group);
                        vc.OtherViews[user].Groups.Add(groupName, new List<ViewModel>());
                        foreach (FileInfoBase fileInfo in TariscopeViewLoader.EnumerateForUserInGroup(user, groupName))
                        {
                            FilterGridView view = TariscopeViewLoader.Read(fileInfo);
                            vc.OtherViews[user].Groups[groupName].Add(new ViewModel()
                            {
                                Name = view.Name,
                                OwnerName = view.Owner,
                                ViewType = view.ViewType.ToViewTypeModel(),
                                OwnerType = ViewOwnerModel.Other,
                                LastEdited = view.ModificationDate,
								Group = groupName
                            });
                        }
                    }
                }
            }

            if (!string.IsNullOrWhiteSpace(search))
            {
                return Search(vc, search);
            }

            return vc;
        }

        /// <summary>
        /// Maps category ID to name for all loaded categories.
        /// </summary>
        public Dictionary<int, string> GetCategories()
        {
            Dictionary<int, string> list = new Dictionary<int, string>();

            using (SqlConnection cn = TariscopeSettings.Connection.GetConnection())
            {
                List<Category> protocols = Categories.Instance(cn).Load();

                foreach (var protocol in protocols)
                {
                    list.Add(protocol.ID, protocol.Name);
                }
            }

            return list;
        }

        /// <summary>
        /// Lists the directory numbers the caller may see, as tuples of DN ID, abonent display name
        /// and the DN's fc value. devices is a comma-separated list of PBX IDs; an empty list keeps
        /// numbers on every PBX. Non-administrators see only abonents whose department, or an
        /// ancestor department, is allowed. Each ancestor checked costs one database lookup.
        /// </summary>
        public List<Tuple<int, string, string>> GetNumbersAndIP(string devices, bool isAdmin, Dictionary<int, bool> allowedDepartments)
        {
            List<int> listDevices = StringToList(devices);
            List<Tuple<int, string, string>> list = new List<Tuple<int, string, string>>();

            using (SqlConnection cn = TariscopeSettings.Connection.GetConnection())
            {
                var entities = DNs.Instance(cn);
                var abonents = Abonents.Instance(cn);
                foreach (var abonent in abonents.SearchAbonent(""))
                {
                    if (isAdmin || IsHasAccessDepartment(cn, abonent.DepartmentID, allowedDepartments))
                    {
                        List<DN> dNs = entities.Load(abonent);
                        foreach (DN dn in dNs)
                        {
                            // A DN is kept when no devices were given or when its PbxId is in the
                            // list.
                            if (listDevices.Count == 0 || listDevices.Contains(dn.PbxId))
                            {
                                // Falls back to first, second and last name joined by spaces when
                                // FullName is blank; string.Join keeps the separator for empty
                                // parts.
                                list.Add(new Tuple<int, string, string>(dn.ID, string.IsNullOrWhiteSpace(abonent.FullName) ?
                                    string.Join(" ", abonent.FirstName, abonent.SecondName, abonent.LastName) : abonent.FullName, dn.fc));
                            }
                        }
                    }
                }
            }

            return list;
        }

        /// <summary>
        /// Maps abonent ID to display name for the abonents the caller may see: administrators get
        /// all, others only those whose department or an ancestor is allowed. The name falls back
        /// to first, second and last name when FullName is blank.
        /// </summary>
        public Dictionary<int, string> GetAbonents(string devices, bool isAdmin, Dictionary<int, bool> allowedDepartments)
        {
            List<int> listDevices = StringToList(devices);
            List<int> listNodes = new List<int>();

            Dictionary<int, string> list = new Dictionary<int, string>();

            using (SqlConnection cn = TariscopeSettings.Connection.GetConnection())
            {
                var entities = Abonents.Instance(cn);
                List<Abonent> abonents = entities.SearchAbonent("");

                foreach (var abonent in abonents)
                {
                    if (isAdmin || IsHasAccessDepartment(cn, abonent.DepartmentID, allowedDepartments))
                    {
                        list.Add(abonent.ID, string.IsNullOrWhiteSpace(abonent.FullName) ?
                            string.Join(" ", abonent.FirstName, abonent.SecondName, abonent.LastName) : abonent.FullName);
                    }
                }
            }

            return list;
        }

        /// <summary>
        /// Builds the node and department tree offered to the caller. Each included node lists its
        /// departments. An accessible department comes with its whole subtree. For an inaccessible
        /// one, only its accessible descendants are lifted into the node's list, each again with
        /// its whole subtree.
        /// </summary>
        public List<AllowedNodeForDepartmentModel> GetDepartments(string devices, bool isAdmin, Dictionary<int, bool> allowedDepartments)
        {
            devices = null;
            List<int> listDevices = StringToList(devices);
            List<int> listNodes = new List<int>();
            List<AllowedNodeForDepartmentModel> ListAllowedNodes = new List<AllowedNodeForDepartmentModel>();

            using (SqlConnection cn = TariscopeSettings.Connection.GetConnection())
            {
                var entities = PBXs.Instance(cn);
                foreach (int device in listDevices)
                {
                    int nodeID = entities.Details(device).NodeID;
                    if (!listNodes.Contains(nodeID))
                    {
                        listNodes.Add(nodeID);
                    }
                }

                var nodeEntities = Nodes.Instance(cn);
                var departmentEntities = Departments.Instance(cn);
                List<Node> nodes = nodeEntities.Load();
                foreach (var node in nodes)
                {
                    if (listNodes.Count == 0 || listNodes.Contains(node.ID))
                    {
                        AllowedNodeForDepartmentModel anm = new AllowedNodeForDepartmentModel
                        {
                            ID = node.ID,
                            NodeName = node.Name
                        };
                        foreach (Department department in departmentEntities.Load(node.ID, true))
                        {
                            if (isAdmin || IsHasAccessDepartment(cn, department.ID, allowedDepartments))
                            {
                                AllowedDepartmentModel adm = new AllowedDepartmentModel
                                {
                                    ID = department.ID,
                                    NodeID = node.ID,
                                    Name = department.Name
                                };

                                // Access to a department covers all its descendants, matching
                                // IsHasAccessDepartment, which grants access when any ancestor is
                                // allowed; so the children are added without further checks.
                                adm.Children.AddRange(GetChildrenOfDepartment(cn, department, node.ID));

                                anm.AllowedDepratments.Add(adm);
                            }
                            else
                            {
                                // The department itself is left out, but its allowed descendants
                                // still appear, attached directly to the node instead of under
                                // this department.
                                anm.AllowedDepratments.AddRange(GetAllowedChildrenOfDepartment(cn, department, node.ID, isAdmin, allowedDepartments));
                            }
                        }

                        ListAllowedNodes.Add(anm);
                    }
                }
            }

            return ListAllowedNodes;
        }

        /// <summary>
        /// For each PBX the caller may see that is in the devices list (all PBXs when the list is
        /// empty), builds its routes with trunks and its gateways. Non-administrators need an
        /// allowedDevices entry with value true. Any exception ends the whole scan and is
        /// swallowed, so the returned list holds only the PBXs finished before the failure. For
        /// instance, a PBX with no root route makes rootRoutes[0] throw.
        /// </summary>
        public List<RoutingModel> GetGateways(string devices, bool isAdmin, Dictionary<int, bool> allowedDevices)
        {
            List<RoutingModel> listGateways = new List<RoutingModel>();
            try
            {
                List<int> listPbx = StringToList(devices);

                using (SqlConnection cn = TariscopeSettings.Connection.GetConnection())
                {
                    var routes = Routes.Instance(cn);
                    var pbxes = PBXs.Instance(cn);
                    var pbxlist = pbxes.Load();
                    foreach (PBX pbx in pbxlist)
                    {
                        if (listPbx.Count == 0 || listPbx.Contains(pbx.ID))
                        {
                            if (isAdmin || (allowedDevices.ContainsKey(pbx.ID) && allowedDevices[pbx.ID]))
                            {
                                RoutingModel routing = new RoutingModel
                                {
                                    DeviceName = pbx.Name,
                                    Routes = new List<RouteModel>(),
                                    Gateways = new List<GatewayModel>()
                                };

                                // Top-level entries of the PBX's route tree, read once without and
                                // once with the flag. Only the first entry of each list is used:
                                // routes hang below the first, and the children of the second are
                                // read as gateways further down.
                                List<Tariscope.DAL.Route> rootRoutes = routes.GetChilds(0, pbx.ID);
                                List<Tariscope.DAL.Route> rootGatewayParents = routes.GetChilds(0, pbx.ID, true);

                                List<Tariscope.DAL.Route> allRoutes = routes.GetChilds(rootRoutes[0].ID);
                                foreach (Tariscope.DAL.Route route in allRoutes)
                                {
                                    routing.Routes.Add(new RouteModel
                                    {
                                        ID = route.ID,
                                        Route = route.fd,
                                        Template = route.ItemTemplate,
                                        Trunks = new List<TrunkModel>(),
                                        Description = route.Name
                                    });

                                    // Children read with the flag become trunks of the first route
                                    // whose Route text equals their fd. When none matches, First
                                    // throws InvalidOperationException and the catch files the
                                    // entry as a gateway instead.
                                    foreach (Tariscope.DAL.Route trunk in routes.GetChilds(route.ID, 0, true))
                                    {
                                        try
                                        {
                                            routing.Routes.First(x => x.Route == trunk.fd).Trunks.Add(new TrunkModel
                                            {
                                                ID = trunk.ID,
                                                Trunk = trunk.Trunk,
                                                Template = trunk.ItemTemplate,
                                                Description = trunk.Name
                                            });
                                        }
                                        catch
                                        {
                                            routing.Gateways.Add(new GatewayModel
                                            {
                                                ID = trunk.ID,
                                                Gateway = trunk.Gateway,
                                                Template = trunk.ItemTemplate,
                                                Description = trunk.Name
                                            });
                                        }
                                    }
                                }

                                // All children of the first entry read with the flag are added as
                                // gateways, after the ones that no route claimed.
                                List<Tariscope.DAL.Route> allGateways = routes.GetChilds(rootGatewayParents[0].ID);

                                foreach (Tariscope.DAL.Route gateway in allGateways)
                                {
                                    routing.Gateways.Add(new GatewayModel
                                    {
                                        ID = gateway.ID,
                                        Gateway = gateway.Gateway,
                                        Template = gateway.ItemTemplate,
                                        Description = gateway.Name
                                    });
                                }

                                listGateways.Add(routing);
                            }
                        }
                    }
                }
            }
            catch
            { }

            return listGateways;
        }

        /// <summary>
        /// Returns every node, each with the devices the caller may see; nodes without visible
        /// devices are still listed with an empty device list. IsAllowed marks the devices named in
        /// the comma-separated devices string. When that string is empty, no device is marked.
        /// </summary>
        public List<AllowedNodeModel> GetDevices(string devices, bool isAdmin, Dictionary<int, bool> allowedDevices)
        {
            List<int> listDevices = StringToList(devices);
            List<AllowedNodeModel> ListAllowedNodes = new List<AllowedNodeModel>();

            using (SqlConnection cn = TariscopeSettings.Connection.GetConnection())
            {
                var nodeEntities = Nodes.Instance(cn);
                var devicesEntities = PBXs.Instance(cn);
                List<Node> nodes = nodeEntities.Load();
                foreach (var node in nodes)
                {
                    AllowedNodeModel anm = new AllowedNodeModel
                    {
                        ID = node.ID,
                        NodeName = node.Name
                    };
                    var nodeDevices = devicesEntities.Load(node);
                    foreach (PBX device in nodeDevices)
                    {
                        // Non-administrators see a device only when allowedDevices holds it with
                        // value true; a missing key counts as not allowed.
                        if (isAdmin || (allowedDevices.ContainsKey(device.ID) && allowedDevices[device.ID]))
                        {
                            anm.AllowedDevices.Add(new AllowedDeviceModel
                            {
                                ID = device.ID,
                                NodeID = node.ID,
                                DeviceName = device.Name,
                                IsAllowed = listDevices.Count != 0 ? (listDevices.Contains(device.ID) ? true : false) : false
                            });
                        }
                    }

                    ListAllowedNodes.Add(anm);
                }
            }

            return ListAllowedNodes;
        }

        /// <summary>
        /// Lists the saved filters for a view type, optionally preceded by the no-filter
        /// placeholder named NoFilterString. The type name and the two-letter code of the current
        /// UI language select which filters TariscopeFilterManager enumerates.
        /// </summary>
        public List<FileInfoBase> LoadFilter(ViewTypeModel type, bool DontAddNo = false)
        {
            List<FileInfoBase> filters = new List<FileInfoBase>();

            if (!DontAddNo)
            {
                filters.Add(new FilterInfo() { Name = NoFilterString });
            }

            foreach (FileInfoBase fileInfo in
                new TariscopeFilterManager(type.ToString(), Thread.CurrentThread.CurrentUICulture.TwoLetterISOLanguageName).Enumerate())
            {
                filters.Add(fileInfo);
            }

            return filters;
        }

        /// <summary>
        /// Overwrites the SQL of an existing filter with this name for the type and current UI
        /// language, setting the given owner and the current time as change date. A name that is
        /// not found is not created, and nothing is saved.
        /// </summary>
        public void SaveSQLFilter(ViewTypeModel type, string Name, string SQL, string OwnerName)
        {
            foreach (FileInfoBase fileInfo in
                new TariscopeFilterManager(type.ToString(), Thread.CurrentThread.CurrentUICulture.TwoLetterISOLanguageName).Enumerate())
            {
                if (fileInfo.Name == Name)
                {
                    ITariscopeFilterManager Filters = TariscopeFilters.Instance(type.ToString());

                    FilterInfo fi = new FilterInfo {
                            Name = Name,
                            Path = string.Empty,
                            Filter = new ViewFilter(Name, SQL, type.ToString(), OwnerName) {ChangeDate = DateTime.Now}
                        };
                    Filters.Save(fi);
                }
            }
        }

        /// <summary>
        /// Builds the WHERE condition for a calls view from the edit form. Each part that yields
        /// SQL is appended, and _and is recomputed before every part, so the first part gets no
        /// leading AND and later ones do. Example: a period part P followed by a devices part D
        /// gives P AND D. The parts are then combined with the named base filter and, for
        /// non-administrators who chose no devices, with their allowed nodes and PBXs.
        /// </summary>
        public string BuildSQLForCalls(EditCallsViewModel model, bool IsAdmin, List<int> ANodes, List<int> ADevices, List<int> ADepartment)
        {
            StringBuilder sb = new StringBuilder();
            string _and = "AND";

            sb.Append(model.Period.ToSql_Calls(model.YearNumber, model.YMonthNumber, model.PeriodFromEnable ? model.From : null, model.PeriodToEnable ? model.To : null));

            _and = sb.Length > 0 ? " AND" : "";
            // DevicesHidden is a comma-separated list of PBX IDs. StringToList throws
            // FormatException on a non-numeric entry, and an empty list gives no device clause.
            string devices = StringToList(model.DevicesHidden).PbxToSql();
            if (!string.IsNullOrWhiteSpace(devices))
            {
                sb.Append($"{_and} {devices}");
            }

            _and = sb.Length > 0 ? " AND" : "";
            // The hidden values take priority over the visible text boxes whenever they are not
            // blank.
            string sFiltV = string.IsNullOrWhiteSpace(model.SourceTextHidden) ? model.SourceText : model.SourceTextHidden; 
            string dFiltV = string.IsNullOrWhiteSpace(model.DestinationTextHidden) ? model.DestinationText : model.DestinationTextHidden;

            string s, d;
            if (!string.IsNullOrEmpty(sFiltV))
            {
                s = model.Source.SourceToSql(sFiltV, IsAdmin, ADepartment);
            }
            else
            {
                s = "";
            }
            
            if (!string.IsNullOrEmpty(dFiltV))
            {
                d = model.Destination.DestinationToSql(dFiltV, IsAdmin, ADepartment);
            }
            else d = "";

            // With both texts empty, SourceToSql and DestinationToSql are still called with the
            // empty values, so any condition they produce for that case is used.
            if (string.IsNullOrEmpty(sFiltV) && string.IsNullOrEmpty(dFiltV))
            {
                s = model.Source.SourceToSql(sFiltV, IsAdmin, ADepartment);
                d = model.Destination.DestinationToSql(dFiltV, IsAdmin, ADepartment);

            }


            if (string.IsNullOrWhiteSpace(s) && !string.IsNullOrWhiteSpace(d))
            {
                sb.Append($"{_and} ({d})");
            }
            else if (!string.IsNullOrWhiteSpace(s) && string.IsNullOrWhiteSpace(d))
            {
                sb.Append($"{_and} ({s})");
            }
            else if (!string.IsNullOrWhiteSpace(s) && !string.IsNullOrWhiteSpace(d))
            {
                // When both sides are present, they are joined by the operator chosen in
                // SourceAndDestination and wrapped in one pair of parentheses, so the pair acts as
                // one clause in the AND chain.
                sb.Append($"{_and} ({s} {model.SourceAndDestination.ToSql()} {d})");
            }

            _and = sb.Length > 0 ? " AND" : "";
            string tmp = model.FromCity.FromCitySql();
            if (!string.IsNullOrWhiteSpace(tmp))
            {
                sb.Append($"{_and} {tmp}");
            }

            _and = sb.Length > 0 ? " AND" : "";
            tmp = model.ToCity.ToCitySql();
            if (!string.IsNullOrWhiteSpace(tmp))
            {
                sb.Append($"{_and} {tmp}");
            }

            _and = sb.Length > 0 ? " AND" : "";
            tmp = model.Directions.CallDirectionToSql();
            if (!string.IsNullOrWhiteSpace(tmp))
            {
                sb.Append($"{_and} {tmp}");
            }

            _and = sb.Length > 0 ? " AND" : "";
            tmp = model.CallTypes.CallTypeToSql();
            if (!string.IsNullOrWhiteSpace(tmp))
            {
                sb.Append($"{_and} {tmp}");
            }


            _and = sb.Length > 0 ? " AND" : "";
            tmp = model.RecordTypes.RecTypeToSql();
            if (!string.IsNullOrWhiteSpace(tmp))
            {
                sb.Append($"{_and} {tmp}");
            }


            _and = sb.Length > 0 ? " AND" : "";
            tmp = model.TerminationReasonCodes.ReleaseCauseToSql();
            if (!string.IsNullOrWhiteSpace(tmp))
            {
                sb.Append($"{_and} {tmp}");
            }


            _and = sb.Length > 0 ? " AND" : "";
            tmp = model.AuthCode.AuthCodeToSql();
            if (!string.IsNullOrWhiteSpace(tmp))
            {
                sb.Append($"{_and} {tmp}");
            }

            _and = sb.Length > 0 ? " AND" : "";
            tmp = model.Categories.CategoriesToSql();
            if (!string.IsNullOrWhiteSpace(tmp))
            {
                sb.Append($"{_and} {tmp}");
            }

            _and = sb.Length > 0 ? " AND" : "";
            // Cost bounds are converted with the invariant culture, so the decimal separator in
            // the SQL is always a dot whatever the current culture.
            tmp = Convert.ToString(model.CostFrom, CultureInfo.InvariantCulture).CostFromToToSql(Convert.ToString(model.CostTo, CultureInfo.InvariantCulture));
            if (!string.IsNullOrWhiteSpace(tmp))
            {
                sb.Append($"{_and} {tmp}");
            }


            _and = sb.Length > 0 ? " AND" : "";
            tmp = model.DayTypes.DayTypesToSql();
            if (!string.IsNullOrWhiteSpace(tmp))
            {
                sb.Append($"{_and} {tmp}");
            }

            _and = sb.Length > 0 ? " AND" : "";
            tmp = model.DayFrom.DayTimeToSql(model.DayTo, model.DayFromEnabled, model.DayToEnabled);
            if (!string.IsNullOrWhiteSpace(tmp))
            {
                sb.Append($"{_and} {tmp}");
            }

            _and = sb.Length > 0 ? " AND" : "";
            tmp = model.CallDurationFrom.CallDurationToSql(model.CallDurationTo, model.CallDurationFromEnabled, model.CallDurationToEnabled);
            if (!string.IsNullOrWhiteSpace(tmp))
            {
                sb.Append($"{_and} {tmp}");
            }

            _and = sb.Length > 0 ? " AND" : "";
            tmp = model.CallRingFrom.RingDurationToSql(model.CallRingTo, model.CallRingFromEnabled, model.CallRingToEnabled);
            if (!string.IsNullOrWhiteSpace(tmp))
            {
                sb.Append($"{_and} {tmp}");
            }

            string sqlBase = LoadSQLFilter(model.BaseFilterName, ViewTypeModel.Calls);
            string sqlThis = model.ThisAndBaseFilter.ToSql();
            // Non-administrators who named no devices are limited to their allowed nodes and PBXs;
            // choosing devices or being an administrator leaves this empty.
            string sqlAdmin = IsAdmin || !string.IsNullOrWhiteSpace(devices) ? "" :
                    $"({ANodes.AllowedNodesToSql()} AND {ADevices.AllowedPbxToSql()})";
            // The AND before sqlAdmin is emitted only when sqlAdmin can be non-empty, that is,
            // when no devices were chosen.
            _and = string.IsNullOrWhiteSpace(devices) ? "AND" : "";

            // There are four outcomes. Base filter and form parts are joined by the operator from
            // ThisAndBaseFilter; form parts stand alone; the base filter stands alone; or, with
            // neither, only the restriction remains, which is empty for an administrator. Example
            // for a non-administrator with no devices, no base filter and form text X: X AND
            // (nodes AND PBXs).
            if (!string.IsNullOrWhiteSpace(sqlBase) && sb.Length > 0)
            {
                return $"({sqlBase}) {sqlThis} ({sb}) {(!IsAdmin ? $"{_and} {sqlAdmin}" : "")}";
            }
            if (string.IsNullOrWhiteSpace(sqlBase) && sb.Length > 0)
            {
                return $"{sb} {(!IsAdmin ? $"{_and} {sqlAdmin}" : "")}";
            }
            if (!string.IsNullOrWhiteSpace(sqlBase) && sb.Length == 0)
            {
                return $"({sqlBase}) {(!IsAdmin ? $"{_and} {sqlAdmin}" : "")}";
            }
            return sqlAdmin;
        }

        /// <summary>
        /// Builds the WHERE condition for a services view: period and services, then a restriction
        /// to one abonent or to departments, then the base filter combined as in BuildSQLForCalls.
        /// There is no administrator clause, and with nothing selected the result is empty.
        /// </summary>
        public string BuildSQLForServices(EditServicesViewModel model, List<int> Department)
        {
            StringBuilder sb = new StringBuilder();
            string _and = "AND";

            sb.Append(model.Period.ToSql_Service(model.YearNumber, model.YMonthNumber, model.PeriodFromEnable ? model.From : null, model.PeriodToEnable ? model.To : null));

            _and = sb.Length > 0 ? " AND" : "";
            string tmp = model.Services.ServicesToSql();
            if (!string.IsNullOrWhiteSpace(tmp))
            {
                sb.Append($"{_and} {tmp}");
            }

            string sqlBase = LoadSQLFilter(model.BaseFilterName, ViewTypeModel.Services);
            string sqlThis = model.ThisAndBaseFilter.ToSql();
            string DepartmentnAbonent = "";
            // A chosen abonent takes precedence over the department list, and its value is
            // appended as it is.
            if (model.AbonentHidden != null)
            {
                _and = sb.Length > 0 ? " AND" : "";
                sb.Append(_and + " AbonentID = " + model.AbonentHidden);
            }
            else if (Department.Count() > 0)
            {
                _and = sb.Length > 0 ? " AND" : "";
                String DepartmentStr = "";
                // Joins the department IDs with commas; for departments 4 and 7, the clause ends
                // in WHERE ID IN (4, 7))).
                for (int i = 0; i < Department.Count(); i++)
                {
                    if (i == 0) { DepartmentStr += Department[i].ToString(); }
                    else
                    {
                        DepartmentStr = DepartmentStr + ", " + Department[i].ToString();
                    }
                }
                sb.Append(_and + " AbonentID IN (SELECT ID FROM Abonents WHERE DepartmentID IN (SELECT ID From Departments WHERE ID IN ("+ DepartmentStr + ")))");
            }

            if (!string.IsNullOrWhiteSpace(sqlBase) && sb.Length > 0)
            {
                return $"({sqlBase}) {sqlThis} ({sb})";
            }
            if (string.IsNullOrWhiteSpace(sqlBase) && sb.Length > 0)
            {
                return $"{sb}";
            }
            if (!string.IsNullOrWhiteSpace(sqlBase) && sb.Length == 0)
            {
                return $"({sqlBase})";
            }
            return DepartmentnAbonent;
        }

        /// <summary>
        /// Builds the WHERE condition for an IP traffic view. Period, devices, addresses, ports and
        /// protocols are chained with AND as in BuildSQLForCalls. The final combination with the
        /// base filter and the allowed nodes and PBXs follows the same four cases.
        /// </summary>
        public string BuildSQLForIPv4(EditIPv4ViewModel model, bool IsAdmin, List<int> ANodes, List<int> ADevices)
        {
            StringBuilder sb = new StringBuilder();
            string _and = "AND";

            sb.Append(model.Period.ToSql_IP(model.YearNumber, model.YMonthNumber, model.PeriodFromEnable ? model.From : null, model.PeriodToEnable ? model.To : null));

            _and = sb.Length > 0 ? " AND" : "";
            string devices = StringToList(model.DevicesHidden).PbxToSql();
            if (!string.IsNullOrWhiteSpace(devices))
            {
                sb.Append($"{_and} {devices}");
            }

            _and = sb.Length > 0 ? " AND" : "";
            // Unlike the calls form, there are no hidden values: the visible address texts are
            // always used.
            string s = model.SourceText.SourceIPToSql();
            string d = model.DestinationText.DestinationIPToSql();

            if (string.IsNullOrWhiteSpace(s) && !string.IsNullOrWhiteSpace(d))
            {
                sb.Append($"{_and} ({d})");
            }
            else if (!string.IsNullOrWhiteSpace(s) && string.IsNullOrWhiteSpace(d))
            {
                sb.Append($"{_and} ({s})");
            }
            else if (!string.IsNullOrWhiteSpace(s) && !string.IsNullOrWhiteSpace(d))
            {
                sb.Append($"{_and} ({s} {model.SourceAndDestination.ToSql()} {d})");
            }


            _and = sb.Length > 0 ? " AND" : "";
            string tmp = model.SourcePort.SourcePortToSql();
            if (!string.IsNullOrWhiteSpace(tmp))
            {
                sb.Append($"{_and} {tmp}");
            }


            _and = sb.Length > 0 ? " AND" : "";
            tmp = model.DestinationPort.DestinationPortToSql();
            if (!string.IsNullOrWhiteSpace(tmp))
            {
                sb.Append($"{_and} {tmp}");
            }

            _and = sb.Length > 0 ? " AND" : "";
            tmp = model.Protocols.ProtocolsToSql();
            if (!string.IsNullOrWhiteSpace(tmp))
            {
                sb.Append($"{_and} {tmp}");
            }

            string sqlBase = LoadSQLFilter(model.BaseFilterName, ViewTypeModel.IPTraffic);
            string sqlThis = model.ThisAndBaseFilter.ToSql();
            string sqlAdmin = IsAdmin || !string.IsNullOrWhiteSpace(devices) ? "" :
                    $"({ANodes.AllowedNodesToSql()} AND {ADevices.AllowedPbxToSql()})";
            _and = string.IsNullOrWhiteSpace(devices) ? "AND" : "";

            if (!string.IsNullOrWhiteSpace(sqlBase) && sb.Length > 0)
            {
                return $"({sqlBase}) {sqlThis} ({sb}) {(!IsAdmin ? $"{_and} {sqlAdmin}" : "")}";
            }
            if (string.IsNullOrWhiteSpace(sqlBase) && sb.Length > 0)
            {
                return $"{sb} {(!IsAdmin ? $"{_and} {sqlAdmin}" : "")}";
            }
            if (!string.IsNullOrWhiteSpace(sqlBase) && sb.Length == 0)
            {
                return $"({sqlBase}) {(!IsAdmin ? $"{_and} {sqlAdmin}" : "")}";
            }
            return sqlAdmin;
        }

        /// <summary>
        /// Returns the first free name among stub1.ext, stub2.ext and so on; the unnumbered stub is
        /// never tried. For stub views/Calls and extension xml, with Calls1.xml present and
        /// Calls2.xml absent, the result is views/Calls2.xml.
        /// </summary>
        public string IndexedFilename(string stub, string extension)
        {
            int index = 0;
            string fullName;
            do
            {
                index++;
                fullName = string.Format("{0}{1}.{2}", stub, index, extension);
            }
            while (System.IO.File.Exists(fullName));

            return fullName;
        }

        /// <summary>
        /// Returns the user's recently opened views stored in the history cookie. Entries whose
        /// view file no longer exists are skipped, as are repeats of the same owner and name. The
        /// list is reversed at the end, so it comes back in the opposite of the stored order.
        /// </summary>
        public List<ViewModel> GetLast(string UserEmail, HttpRequest Request, HttpResponse Response)
        {
            List<ViewModel> list = new List<ViewModel>();

            string cookie = GetCookieData(Request, Response);

            JsonSerializerSettings settings = new JsonSerializerSettings
            {
                DateFormatString = CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern +
                        " " + CultureInfo.CurrentCulture.DateTimeFormat.ShortTimePattern
            };
            // An empty cookie deserializes to null, so a fresh empty pool is used instead.
            ViewsLastPool pool = JsonConvert.DeserializeObject<ViewsLastPool>(cookie, settings) ?? new ViewsLastPool();

            if (pool.Views.ContainsKey(UserEmail))
            {
                foreach (ViewsLastModel item in pool.Views[UserEmail])
                {
                    // FirstOrDefault gives null when no earlier entry has the same owner and name,
                    // and Contains(null) is then false, so only the first occurrence is kept.
                    if (TariscopeViewLoader.Exist(item.View) && !list.Contains(list.FirstOrDefault(x => x.OwnerName == item.View.OwnerName && x.Name == item.View.Name)))
                    {
                        list.Add(item.View);
                    }
                }
            }

            list.Reverse();

            return list;
        }

        /// <summary>
        /// Records that UserEmail opened Model. The view's current modification date is stored with
        /// it, and pool.Add receives the history size Size. The pool is then sorted and written
        /// back to the cookie with the default one-month expiry.
        /// </summary>
        public void AddLast(string UserEmail, int Size, ViewModel Model, HttpRequest Request, HttpResponse Response)
        {
            string cookie = GetCookieData(Request, Response);

            JsonSerializerSettings settings = new JsonSerializerSettings
            {
                DateFormatString = CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern +
                        " " + CultureInfo.CurrentCulture.DateTimeFormat.ShortTimePattern
            };
            ViewsLastPool pool = JsonConvert.DeserializeObject<ViewsLastPool>(cookie, settings) ?? new ViewsLastPool();

            Model.LastEdited = GetlastEditDate(Model);

            pool.Add(UserEmail, Model, Size);
            pool.Sort();

            SetCookie(Response, JsonConvert.SerializeObject(pool), null);
        }

        /// <summary>
        /// Replaces a history entry after a view changed its name or place; nothing happens unless
        /// OldModel is in the user's history. The new entry takes the modification date looked up
        /// through OldModel, and what pool.Delete returns for the old entry is handed to pool.Add.
        /// </summary>
        public void EditLast(string UserEmail, int Size, ViewModel OldModel, ViewModel NewModel, HttpRequest Request, HttpResponse Response)
        {
            string cookie = GetCookieData(Request, Response);

            JsonSerializerSettings settings = new JsonSerializerSettings
            {
                DateFormatString = CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern +
                        " " + CultureInfo.CurrentCulture.DateTimeFormat.ShortTimePattern
            };
            ViewsLastPool pool = JsonConvert.DeserializeObject<ViewsLastPool>(cookie, settings) ?? new ViewsLastPool();

            if (pool.Exist(UserEmail, OldModel))
            {
                NewModel.LastEdited = GetlastEditDate(OldModel);

                pool.Add(UserEmail, NewModel, Size, pool.Delete(UserEmail, OldModel));
                pool.Sort();

                SetCookie(Response, JsonConvert.SerializeObject(pool), null);
            }
        }

        /// <summary>
        /// Reads the history size from the database property. If reading or parsing fails for any
        /// reason, the property is written as 5 and 5 is returned, so a non-numeric stored value
        /// gets replaced.
        /// </summary>
        public int GetHistorySize()
        {
            using (SqlConnection cn = TariscopeSettings.Connection.GetConnection())
            {
                try
                {
                    return int.Parse(Properties.GetProperty(cn, WEB_VIEW_HISTORY_SIZE));
                }
                catch (Exception)
                {
                    Properties.SetProperty(cn, WEB_VIEW_HISTORY_SIZE, "5", WEB_VIEW_HISTORY_SIZE);
                    return 5;
                }
            }
        }

        #region private
        /// <summary>
        /// Returns the history cookie's value. When the request carries none, an empty cookie is
        /// set on the response and an empty string is returned, which callers turn into an empty
        /// pool.
        /// </summary>
        private string GetCookieData(HttpRequest Request, HttpResponse Response)
        {
            string cookie = Request.Cookies["TariscopeViewsOpenedHistory"];
            if (cookie == null)
            {
                cookie = SetCookie(Response, "", null);
            }

            return cookie;
        }

        /// <summary>
        /// Sets the history cookie to expire expireTime minutes from now, or one month from now
        /// when expireTime is null, and returns the value so GetCookieData can pass it on.
        /// </summary>
        public string SetCookie(HttpResponse Response, string value, int? expireTime)
        {
            CookieOptions option = new CookieOptions();
            if (expireTime.HasValue)
                option.Expires = DateTime.Now.AddMinutes(expireTime.Value);
            else
                option.Expires = DateTime.Now.AddMonths(1);
            Response.Cookies.Append("TariscopeViewsOpenedHistory", value, option);

            return value;
        }

        /// <summary>
        /// Returns the SQL text of the filter called name for the type. It returns an empty string
        /// for the placeholder, for an unknown name, or when reading the filter throws. The lookup
        /// decides whether it is a standard filter, and a new info object of that kind, carrying
        /// only the name, is passed to Read.
        /// </summary>
        public string LoadSQLFilter(string name, ViewTypeModel type)
        {
            if (name == NoFilterString)
            {
                return "";
            }

            var fl = LoadFilter(type, false).FirstOrDefault(x => x.Name == name);
            if (fl == null)
            {
                return string.Empty;
            }

            FilterInfo filter = (fl is StandardFilterInfo) ?
                new StandardFilterInfo { Name = name } : new FilterInfo { Name = name };

            string sql = string.Empty;
            try
            {
                sql = new TariscopeFilterManager(type.ToString(), Thread.CurrentThread.CurrentUICulture.TwoLetterISOLanguageName).Read(filter).Filter.Filter;
            }
            catch
            {
            }

            return sql;
        }

        /// <summary>
        /// Accepts a filter only if it contains none of the restricted words and the query built
        /// from model with that filter runs without a SqlException. The query really executes with
        /// no time limit, and its whole result is loaded and then discarded. Exceptions other than
        /// SqlException are not caught.
        /// </summary>
        public bool CheckSQLFilter(ViewModel model, string Filter)
        {
            foreach (string restricted in SQL_CUSTOM_FILTER_RESTRICTED_KEYWORDS)
            {
                if (Filter.IndexOf(restricted, StringComparison.CurrentCultureIgnoreCase) >= 0)
                {
                        return false;
                }
            }

            string sql = ReadSQL(model, Filter, null, null, null);
            try
            {
                GetData(sql);
            }
            catch (SqlException)
            {
                return false;
            }
            return true;
        }

        /// <summary>
        /// Lists distinct numbers with abonent name and ID from calls matching both the view's base
        /// filter and Filter. The two conditions are joined without parentheses; for base A and
        /// Filter B, the inserted text is AND A AND B.
        /// </summary>
        public List<Tuple<int, string, string>> GetViewNumbers(ViewModel model, string Filter)
        {
            List<Tuple<int, string, string>> list = new List<Tuple<int, string, string>>();

            string sqlView = GetSQLFilter(model);
            string sql = string.Empty;

            if (!string.IsNullOrWhiteSpace(sqlView) && !string.IsNullOrWhiteSpace(Filter))
            {
                sql = "AND " + sqlView + " AND " + Filter;
            }
            else if (!string.IsNullOrWhiteSpace(sqlView))
            {
                sql = "AND " + sqlView;
            }
            else if (!string.IsNullOrWhiteSpace(Filter))
            {
                sql = "AND " + Filter;
            }

            string query = string.Format(SQL_GET_VIEW_NUMBERS, sql);

            using (SqlConnection cn = TariscopeSettings.Connection.GetConnection())
            {
                SqlCommand cmd = cn.CreateCommand();
                cmd.CommandText = query;
                cmd.CommandTimeout = 0;

                using (SqlDataReader dr = cmd.ExecuteReader())
                {
                    while (dr.Read())
                    {
                        // Columns are read by the aliases given in the first half of
                        // SQL_GET_VIEW_NUMBERS, since a UNION takes its column names from that
                        // half.
                        int id = DataReader.GetInt32(dr, "ID");
                        string name = DataReader.GetString(dr, "Name");
                        string number = DataReader.GetString(dr, "Number");

                        list.Add(new Tuple<int, string, string>(id, name, number));
                    }
                }
            }

            return list;
        }

        /// <summary>
        /// Maps a loaded view file onto an edit model. OldName starts equal to Name so SaveEdited
        /// can detect a rename. Fields is keyed by FullName, so two fields with the same FullName
        /// make Add throw. Sorting lists the sorted fields in field order. Grouping is filled only
        /// when some field uses the Count group function, and then holds every visible or
        /// always-included field whose group function is not Default.
        /// </summary>
        private EditAnyViewModel ReadforEdit(FileInfoBase view, string path, string group)
        {
            FilterGridView gw = TariscopeViewLoader.Read(view);
            EditAnyViewModel model = new EditAnyViewModel()
            {
                Name = gw.Name,
                OldName = gw.Name,
                Owner = gw.Owner,
                Group = group,
                Path = path,
                Type = gw.ViewType.ToViewTypeModel(),
                Filter = gw.Filter,
                BaseFilter = gw.ConstantFilter,
                RowLimit = gw.RowLimit,
                Fields = new Dictionary<string, ViewFieldModel>(),
                Sorting = new List<ViewFieldModel>(),
                Grouping = new List<ViewFieldModel>()
            };
            bool hasAggregation = gw.Fields.Any(x => x.GetGroupFunction() == GroupFunction.Count);
            foreach (var field in gw.Fields)
            {
                model.Fields.Add(field.FullName, new ViewFieldModel()
                {
                    Name = field.FullName,
                    DisplayName = field.DisplayName,
                    DataType = field.DataType,
                    Visible = field.Visible,
                    SortedBy = field.IsSortedBy,
                    SortedDirection = field.SortDirection,
                    Grouping = field.GetGroupFunction()
                });
                if (field.IsSortedBy)
                {
                    model.Sorting.Add(new ViewFieldModel()
                    {
                        Name = field.FullName,
                        DisplayName = field.DisplayName,
                        Visible = true,
                        SortedBy = field.IsSortedBy,
                        SortedDirection = field.SortDirection
                    });
                }
                if (hasAggregation)
                {
                    if (field.GetGroupFunction() != GroupFunction.Default)
                    {
                        if (field.Visible || field.AlwaysInclude)
                        {
                            model.Grouping.Add(new ViewFieldModel()
                            {
                                Name = field.FullName,
                                DisplayName = field.DisplayName,
                                Visible = true,
                                Grouping = field.GetGroupFunction()
                            });
                        }
                    }
                }
            }
            return model;
        }
        /// <summary>
        /// Applies the caller's overrides to a freshly loaded view, builds the query with optional
        /// paging, runs it, and wraps the rows with column, sort, group and hidden-column
        /// information. The overrides change only this in-memory copy; the method does not write
        /// the file.
        /// </summary>
        private DisplayViewModel Read(FileInfoBase view, string Filter = null, List<string> Fields = null, Dictionary<string, bool> Sorting = null,
            Dictionary<string, GroupFunction> Grouping = null, int? start = null, int? stop = null, bool nolimit = false, bool forExport = false)
        {
            FilterGridView gw = TariscopeViewLoader.Read(view);

            // With nolimit, the row limit is set to 0 before the query is built.
            if (nolimit)
                gw.RowLimit = 0;

            // A field list hides every field, shows the listed ones and orders the fields by the
            // list; names the view does not have are skipped when showing fields.
            if (Fields != null)
            {
                gw.Fields.ForEach(x => x.Visible = false);

                foreach (string item in Fields)
                {
                    FilterViewField field = gw.Fields.FirstOrDefault(x => x.FullName == item);
                    if (field != null)
                    {
                        field.Visible = true;
                    }
                }

                gw.Fields.Reorder(Fields);
            }

            // Saved sorting is always cleared, so the view file's sort settings are not used. Only
            // the Sorting argument counts, in entry order as sort priority, with true meaning
            // ascending.
            gw.Fields.ForEach(x => x.IsSortedBy = false);
            gw.SortedFieldNames = new List<string>();

            if (Sorting != null)
            {
                foreach (var item in Sorting)
                {
                    FilterViewField field = gw.Fields.FirstOrDefault(x => x.FullName == item.Key);
                    if (field != null)
                    {
                        field.IsSortedBy = true;
                        field.SortDirection = item.Value ? SortDirection.Asc : SortDirection.Desc;
                        gw.SortedFieldNames.Add(field.FullName);
                    }
                }
            }

            if (Grouping != null)
            {
                // Grouping replaces all group functions: every field is reset to Default before
                // the given ones are applied.
                gw.Fields.ForEach(x => x.SetGroupFunction(GroupFunction.Default));

                foreach (var item in Grouping)
                {
                    FilterViewField field = gw.Fields.FirstOrDefault(x => x.FullName == item.Key);
                    if (field != null)
                    {
                        field.SetGroupFunction(item.Value);
                    }
                }
            }

            string query = gw.GetQuery(Filter, start, stop, forExport);

            // Applies only when viAccount appears after position 0. Up to and including the first
            // AbonentID at or after position 7, AbonentID becomes AccountID. When that head is
            // over 30 characters, AbonentID IN and the Abonents subselect in the rest switch to
            // AccountID too. Example: SELECT AbonentID FROM viAccount WHERE AbonentID IN (SELECT
            // ID FROM Abonents) finds AbonentID at 7; the head SELECT AccountID is 16 characters,
            // so the rest stays unchanged.
            if (query.IndexOf("viAccount", 0, query.Length - 5) > 0)
            {
                int index = query.IndexOf("AbonentID", 7, query.Length - 10);
                if (index > 0)
                {
                    string p1 = query.Substring(0, index + 9);
                    string p2 = query.Substring(index + 9, query.Length - index - 9);
                    string p1_r = p1.Replace("AbonentID", "AccountID");
                    if(p1_r.Length > 30)
                    {
                        p2 = p2.Replace("AbonentID IN", "AccountID IN");
                        p2 = p2.Replace("(SELECT ID FROM Abonents", "(SELECT AccountID FROM Abonents");
                    }
                    query = p1_r + p2;
                }
            }

            DataTable dt = GetData(query);
            DisplayViewModel model = dt.ToDisplayViewModel();

            // Column titles follow field order and include always-included fields except in
            // exports. RowsSort and RowsGroup below use the same rule, so the three stay aligned.
            model.Columns = new List<string>();
            foreach (var field in gw.Fields)
            {
                if (field.Visible || (field.AlwaysInclude && !forExport))
                {
                    model.Columns.Add(field.DisplayName);
                }
            }

            model.RowsSort = new Dictionary<string, bool>();
            foreach (var field in gw.Fields)
            {
                if (field.Visible || (field.AlwaysInclude && !forExport))
                {
                    if (field.IsSortedBy)
                    {
                        model.RowsSort.Add(field.FullName, field.SortDirection == SortDirection.Asc);
                    }
                }
            }

            model.RowsGroup = new Dictionary<string, string>();
            // Group information is sent only when some field's group function is Count; then every
            // shown field gets the text of its group function.
            if (gw.Fields.Any(x => x.GroupFunction == GroupFunction.Count))
            {
                foreach (var field in gw.Fields)
                {
                    if (field.Visible || (field.AlwaysInclude && !forExport))
                    {
                        model.RowsGroup.Add(field.FullName, field.GetGroupFunction().GetText());
                    }
                }
            }

            // Fields that are always included but not visible are listed by short name in
            // ExtraHide.
            model.ExtraHide = new List<string>();
            foreach (var field in gw.Fields)
            {
                if (!field.Visible && field.AlwaysInclude)
                {
                    model.ExtraHide.Add(field.ShortName);
                }
            }

            return model;
        }
        /// <summary>
        /// Builds the query text for a view with the caller's overrides, without paging, limit
        /// changes or running it. Unlike Read, it does not reorder fields and does not clear the
        /// saved sorting. Given sort fields are appended to SortedFieldNames as loaded from the
        /// file.
        /// </summary>
        private string ReadForSQL(FileInfoBase view, string Filter = null, List<string> Fields = null, Dictionary<string, bool> Sorting = null,
            Dictionary<string, GroupFunction> Grouping = null)
        {
            FilterGridView gw = TariscopeViewLoader.Read(view);

            if (Fields != null)
            {
                gw.Fields.ForEach(x => x.Visible = false);

                foreach (string item in Fields)
                {
                    FilterViewField field = gw.Fields.FirstOrDefault(x => x.FullName == item);
                    if (field != null)
                    {
                        field.Visible = true;
                    }
                }
            }

            if (Sorting != null)
            {
                foreach (var item in Sorting)
                {
                    FilterViewField field = gw.Fields.FirstOrDefault(x => x.FullName == item.Key);
                    if (field != null)
                    {
                        field.IsSortedBy = true;
                        field.SortDirection = item.Value ? SortDirection.Asc : SortDirection.Desc;
                        gw.SortedFieldNames.Add(field.FullName);
                    }
                }
            }

            if (Grouping != null)
            {
                gw.Fields.ForEach(x => x.SetGroupFunction(GroupFunction.Default));

                foreach (var item in Grouping)
                {
                    FilterViewField field = gw.Fields.FirstOrDefault(x => x.FullName == item.Key);
                    if (field != null)
                    {
                        field.SetGroupFunction(item.Value);
                    }
                }
            }

            return gw.GetQuery(Filter);
        }
        /// <summary>
        /// Runs query on a new connection with CommandTimeout 0, meaning no time limit, and loads
        /// the whole result into a DataTable. The reader and connection are disposed before the
        /// table is returned; the table stays usable because DataTable.Load copies the rows.
        /// </summary>
        private DataTable GetData(string query)
        {
            using (SqlConnection cn = TariscopeSettings.Connection.GetConnection())
            {
                SqlCommand cmd = cn.CreateCommand();
                cmd.CommandText = query;
                cmd.CommandTimeout = 0;

                using (SqlDataReader dr = cmd.ExecuteReader())
                {
                    DataTable dt = new DataTable();
                    dt.Load(dr);
                    return dt;
                }
            }
        }

        /// <summary>
        /// Returns the whole subtree below parent as nested models, with one database load per
        /// department and NodeID stamped on every entry; no access checks are made here.
        /// </summary>
        private List<AllowedDepartmentModel> GetChildrenOfDepartment(SqlConnection cn, Department parent, int NodeID)
        {
            List<AllowedDepartmentModel> list = new List<AllowedDepartmentModel>();

            List<Department> children = Departments.Instance(cn).Load(parent);
            foreach (Department child in children)
            {
                AllowedDepartmentModel adm = new AllowedDepartmentModel
                {
                    ID = child.ID,
                    NodeID = NodeID,
                    Name = child.Name
                };

                adm.Children.AddRange(GetChildrenOfDepartment(cn, child, NodeID));

                list.Add(adm);
            }

            return list;
        }

        /// <summary>
        /// Returns the parts of the subtree below parent that the caller may see. An accessible
        /// child comes with its full subtree. An inaccessible child is skipped, and its accessible
        /// descendants are returned in its place, flattened into this level.
        /// </summary>
        private List<AllowedDepartmentModel> GetAllowedChildrenOfDepartment(SqlConnection cn, Department parent, int NodeID,
            bool isAdmin, Dictionary<int, bool> allowedDepartments)
        {
            List<AllowedDepartmentModel> list = new List<AllowedDepartmentModel>();

            List<Department> children = Departments.Instance(cn).Load(parent);
            foreach (Department child in children)
            {
                if (isAdmin || IsHasAccessDepartment(cn, child.ID, allowedDepartments))
                {
                    AllowedDepartmentModel adm = new AllowedDepartmentModel
                    {
                        ID = child.ID,
                        NodeID = NodeID,
                        Name = child.Name
                    };

                    adm.Children.AddRange(GetChildrenOfDepartment(cn, child, NodeID));

                    list.Add(adm);
                }
                else
                {
                    list.AddRange(GetAllowedChildrenOfDepartment(cn, child, NodeID, isAdmin, allowedDepartments));
                }
            }

            return list;
        }

        /// <summary>
        /// Parses a comma-separated list of integers: "3,5,8" gives 3, 5 and 8, and blank or null
        /// input gives an empty list, which callers read as no restriction. int.Parse throws
        /// FormatException for an empty or non-numeric item, such as the middle of "3,,8". Spaces
        /// around a number are accepted.
        /// </summary>
        private List<int> StringToList(string str)
        {
            List<int> res = new List<int>();
            if (string.IsNullOrWhiteSpace(str))
            {
                return res;
            }
            foreach (var item in str.Split(new char[] { ','}).ToList())
            {
                res.Add(int.Parse(item));
            }
            return res;
        }

        /// <summary>
        /// Applies the name or owner search to every list in the collector, replacing each list
        /// with a filtered copy. The same collector object is changed and returned, and LastViews
        /// is left as it is.
        /// </summary>
        private ViewsCollector Search(ViewsCollector source, string search)
        {
            source.StandartViews = Search(source.StandartViews, search);
            source.SharedViews = Search(source.SharedViews, search);
            source.YourViews = Search(source.YourViews, search);
            Dictionary<string, UserViewsCollectionModel> dict = new Dictionary<string, UserViewsCollectionModel>();
            foreach (var item in source.OtherViews)
            {
                dict.Add(item.Key, Search(item.Value, search));
            }
            source.OtherViews = dict;

            return source;
        }

        /// <summary>
        /// Filters the ungrouped views and each group's views; a group is kept even when none of
        /// its views match.
        /// </summary>
        private UserViewsCollectionModel Search(UserViewsCollectionModel source, string search)
        {
            source.WithoutGroups = Search(source.WithoutGroups, search);
            Dictionary<string, List<ViewModel>> dict = new Dictionary<string, List<ViewModel>>();
            foreach (var item in source.Groups)
            {
                dict.Add(item.Key, Search(item.Value, search));
            }
            source.Groups = dict;

            return source;
        }

        /// <summary>
        /// Keeps views whose name or owner contains search, compared after lowering both sides with
        /// the current culture.
        /// </summary>
        private List<ViewModel> Search(List<ViewModel> source, string search)
        {
            List<ViewModel> list = new List<ViewModel>();
            foreach (ViewModel item in source)
            {
                if (item.Name.ToLower().Contains(search.ToLower())
                    || item.OwnerName.ToLower().Contains(search.ToLower()))
                {
                    list.Add(item);
                }
            }

            return list;
        }

        /// <summary>
        /// Grants access when the department itself is marked true, or else when any ancestor is.
        /// Example: department 12 has parent 5, whose parent is 0, and allowedDepartments holds 5
        /// as true; 12 has no entry, CheckParent finds 5 and returns true. An entry set to false
        /// does not deny access, because the ancestors are still checked.
        /// </summary>
        private bool IsHasAccessDepartment(SqlConnection cn, int id, Dictionary<int, bool> allowedDepartments)
        {
            if (allowedDepartments.ContainsKey(id) && allowedDepartments[id])
            {
                return true;
            }

            return CheckParent(cn, id, allowedDepartments);
        }

        /// <summary>
        /// Walks up one parent per call, loading each department from the database, until an
        /// allowed ancestor is found or ParentID is 0, which ends the walk with false.
        /// </summary>
        private bool CheckParent(SqlConnection cn, int id, Dictionary<int, bool> allowedDepartments)
        {
            var entities = Departments.Instance(cn);
            int parent = entities.Details(id).ParentID;

            if (parent == 0)
            {
                return false;
            }

            if (allowedDepartments.ContainsKey(parent) && allowedDepartments[parent])
            {
                return true;
            }

            return CheckParent(cn, parent, allowedDepartments);
        }
        #endregion
        #endregion

        #region Export
        public ExportTo Format { get; set; }

        /// <summary>
        /// Fixed at four columns (name, type, owner and last modify date), matching ColumnHeaders
        /// and GetCellText.
        /// </summary>
        public int ColumnsCount { get => 4; }

        /// <summary>
        /// Counts ViewsForExport, so it throws NullReferenceException while that list is still
        /// null.
        /// </summary>
        public int RowsCount { get => ViewsForExport.Count; }

        /// <summary>
        /// Every cell is exported as text, dates included, since GetCellText formats them as
        /// strings.
        /// </summary>
        public Type GetCellType(int row, int column)
        {
            return typeof(string);
        }

        public string GetColumnName(int column)
        {
            return ColumnHeaders[column];
        }

        /// <summary>
        /// Every column gets the same fixed width, the header and rows get fixed heights, and no
        /// column or row is hidden.
        /// </summary>
        public int GetColumnWidth(int column)
        {
            return 266;
        }

        public int GetColumnHeadersHeight()
        {
            return 30;
        }

        public bool GetColumnVisible(int column)
        {
            return true;
        }

        public bool GetRowVisible(int row)
        {
            return true;
        }

        public int GetRowHeight(int row)
        {
            return 20;
        }

        /// <summary>
        /// Column 0 is the name, 1 the view type's enum name, 2 the owner, and 3 the last edit date
        /// in the current culture's default format, or empty when unknown. Any other column gives
        /// an empty string.
        /// </summary>
        public string GetCellText(int row, int column)
        {
            switch (column)
            {
                case 0: return ViewsForExport[row].Name ?? "";
                case 1: return ViewsForExport[row].ViewType.ToString() ?? "";
                case 2: return ViewsForExport[row].OwnerName ?? "";
                case 3: return ViewsForExport[row].LastEdited.HasValue ? ViewsForExport[row].LastEdited.Value.ToString() : "";
                default: return "";
            }
        }

        /// <summary>
        /// The style wrapper is created on first use by GetTableStyle or GetCellStyle.
        /// </summary>
        public Lazy<ExportStyleWraper> Style { get; set; } = new Lazy<ExportStyleWraper>();
        public ExportStyle GetTableStyle()
        {
            return Style.Value.GetRegularStyle();
        }

        public ExportStyle GetCellStyle(int row, int column)
        {
            // Row -1 stands for the header row and gets the head style; every data row gets the
            // regular style.
            return (row == -1) ? Style.Value.GetHeadStyle() : Style.Value.GetRegularStyle();
        }

        #endregion
    }
}
