/*
 * Manages the restricted subscribers and departments of a node. It loads them through Limiting on
 * a new connection per call and, for non-admin callers, keeps only rows whose DepartmentID is in
 * the allowed set built from the supplied dictionary. The resulting list can then be searched,
 * sorted and exported as a ten-column table. Unrestrict does not change records directly; it adds
 * one queue item per PBX of the node. The export members read the ForExport, Format and Style
 * properties, so ForExport must be assigned before RowsCount or GetCellText are used.
 */
#nullable disable
using ExportExportStyle = QuataRo.Shared.Export.ExportStyle;
using System;
using System.Collections.Generic;
using System.Linq;
using QuataRo.Tariscope.Common;
using QuataRo.Tariscope.WebAdministration.Managers.Nodes;
using QuataRo.Tariscope.WebAdministration.Settings;
using QuataRo.Tariscope.DAL;

using QuataRo.Tariscope.WebAdministration.Export;
using Microsoft.Data.SqlClient;

namespace QuataRo.Tariscope.WebAdministration.Managers.Nodes
{
    public class RestrictedSubscribersManager : CookieBase<RestrictedObject>,
                                                IExport,
                                                ITariscopeExportTable
    {
        public RestrictedSubscribersManager () : base ("RestrictedSubscribers") {}

        /// <summary>
        /// Opens one connection and, for every PBX loaded for NodeID, queues an
        /// UnrestrictSubscriber item for subscriber ID. A node with PBXs 3 and 5 gets two queue
        /// items, and a node with no PBXs gets none.
        /// </summary>
        public void Unrestrict (int NodeID, int ID)
        {
            using (SqlConnection pc = TariscopeSettings.Connection.GetConnection())
            {
                Limiting instance = Limiting.Instance (pc);
                foreach (PBX pbx in PBXs.Instance (pc).Load (NodeID))
                    instance.AddQueue (pbx.ID, ID, RestrictQueueItemType.UnrestrictSubscriber);
            }
        }

        /// <summary>
        /// The position of each header matches the column index in GetCellText, and the same
        /// strings are the keys Sort accepts. GetColumnName indexes this array directly, so a
        /// column outside 0–9 throws.
        /// </summary>
        public string[] ColumnHeaders = new string[10]
        {
            "ID", "AbonentName",
            "DN", "AuxID", "CategoryName",
            "Credit", "Debit", "LimitingGroupId",
            "LastRestrictDate", "DepartmentName"
        };

        public override void InitColumns ()
        {
            // Ten short keys with their default visibility; only id, abName, cred and deb start
            // out visible.
            this.Columns = new Dictionary<string, bool>()
            {
                { "id", true },       { "abName", true },
                { "dn", false },     { "aux", false },
                { "cat", false },     { "cred", true },
                { "deb", true },      { "limgr", false },
                { "date", false },
                { "dep", false }
            };
        }

        public override List<RestrictedObject> Sort (List<RestrictedObject> list)
        {
            // SortColumnName must equal one of the header strings exactly, including case. Each
            // match returns a new list, and any other name returns the same list instance
            // unsorted.
            switch (SortColumnName)
            {
                case "ID": if (IsAsc)
                        return list.OrderBy (item => item.ID).ToList ();
                    else return list.OrderByDescending (item => item.ID).ToList ();

                case "AbonentName": if (IsAsc)
                        return list.OrderBy (item => item.AbonentName).ToList ();
                    else return list.OrderByDescending (item => item.AbonentName).ToList ();

                case "DN": if (IsAsc)
                        return list.OrderBy (item => item.DN).ToList ();
                    else return list.OrderByDescending (item => item.DN).ToList ();

                case "AuxID": if (IsAsc)
                        return list.OrderBy (item => item.AuxID).ToList ();
                    else return list.OrderByDescending (item => item.AuxID).ToList ();

                case "CategoryName": if (IsAsc)
                        return list.OrderBy (item => item.CategoryName).ToList ();
                    else return list.OrderByDescending (item => item.CategoryName).ToList ();

                case "Credit": if (IsAsc)
                        return list.OrderBy (item => item.Credit).ToList ();
                    else return list.OrderByDescending (item => item.Credit).ToList ();

                case "Debit": if (IsAsc)
                        return list.OrderBy (item => item.Debit).ToList ();
                    else return list.OrderByDescending (item => item.Debit).ToList ();

                case "LimitingGroupId": if (IsAsc)
                        return list.OrderBy (item => item.LimitingGroupId).ToList ();
                    else return list.OrderByDescending (item => item.LimitingGroupId).ToList ();

                case "LastRestrictDate": if (IsAsc)
                        return list.OrderBy (item => item.LastRestrictDate).ToList ();
                    else return list.OrderByDescending (item => item.LastRestrictDate).ToList ();

                case "DepartmentName": if (IsAsc)
                        return list.OrderBy (item => item.DepartmentName).ToList ();
                    else return list.OrderByDescending (item => item.DepartmentName).ToList ();
            }

            return list;
        }

        public List<RestrictedObject> Search (List<RestrictedObject> list, string SearchParam)
        {
            // Null, empty or whitespace-only input returns the original list instance, not a copy.
            if (string.IsNullOrWhiteSpace (SearchParam))
                return list;

            List<RestrictedObject> tmp = new List<RestrictedObject>();

            // The term is lowercased once, while each row's ID is compared as a plain decimal
            // string. For example, "12" matches IDs 12, 112 and 1203.
            SearchParam = SearchParam.ToLower ();
            foreach (RestrictedObject obj in list)
            {
                // A null AbonentName is treated as empty, so such rows can still match by ID.
                if (obj.ID.ToString ().Contains (SearchParam) ||
                    (obj.AbonentName ?? "").ToLower ().Contains (SearchParam))
                    tmp.Add (obj);
            }

            return tmp;
        }

        public List<RestrictedObject> GetAbonents (int NodeID, bool ShowUnrestricted, bool IsAdmin, Dictionary<int, bool> depts)
        {
            List<RestrictedObject> list = new List<RestrictedObject>();

            // Admins receive every loaded row unfiltered. Other callers get only rows whose
            // DepartmentID is among the allowed departments.
            if (IsAdmin)
            {
                using (SqlConnection pc = TariscopeSettings.Connection.GetConnection())
                    list = Limiting.Instance(pc).LoadLimitedSubscribers(NodeID, ShowUnrestricted).ToList();
            }
            else
            {
                // The allowed set is built before the connection is opened and is then checked
                // once per loaded subscriber.
                var allowedDepartments = AccountsSummaryManager.GetAllAllowedDepartments(depts);
                using (SqlConnection pc = TariscopeSettings.Connection.GetConnection())
                    foreach (var rObj in Limiting.Instance(pc)
                                                 .LoadLimitedSubscribers(NodeID, ShowUnrestricted))
                        if(allowedDepartments.Contains(rObj.DepartmentID))
                             list.Add(rObj);
            }

            return list;
        }

        /// <summary>
        /// Same admin and department filtering as GetAbonents, but the rows come from
        /// LoadLimitedDepartments.
        /// </summary>
        public List<RestrictedObject> GetDepartments (int NodeID, bool ShowUnrestricted, bool IsAdmin, Dictionary<int, bool> depts)
        {
            List<RestrictedObject> list = new List<RestrictedObject>();

            if (IsAdmin)
            {
                using (SqlConnection pc = TariscopeSettings.Connection.GetConnection())
                    list = Limiting.Instance(pc).LoadLimitedDepartments(NodeID, ShowUnrestricted).ToList();
            }
            else
            {
                var allowedDepartments = AccountsSummaryManager.GetAllAllowedDepartments(depts);
                using (SqlConnection pc = TariscopeSettings.Connection.GetConnection())
                    foreach (var rObj in Limiting.Instance(pc)
                                                 .LoadLimitedDepartments(NodeID, ShowUnrestricted))
                        if (allowedDepartments.Contains(rObj.DepartmentID))
                             list.Add(rObj);
            }

            return list;
        }

        /// <summary>
        /// The wrapper is only created when a style is first requested.
        /// </summary>
        public Lazy<ExportStyleWraper> Style { get; set; } = new Lazy<ExportStyleWraper>();

        public List<RestrictedObject> ForExport { get; set; }

        public ExportTo Format { get; set; }

        public int ColumnsCount => 10;

        /// <summary>
        /// Reads ForExport directly, so it throws if ForExport has not been assigned.
        /// </summary>
        public int RowsCount => ForExport.Count;

        public ExportExportStyle GetCellStyle (int row, int column)
        {
            // Row -1 stands for the header row and gets the head style. Every data row gets the
            // regular style.
            if (row == -1)
                return this.Style.Value.GetHeadStyle();

            return this.Style.Value.GetRegularStyle();
        }

        public string GetCellText (int row, int column)
        {
            switch (column)
            {
                // The export writes ObjectID here, while search and the "ID" sort use the ID
                // property.
                case 0: return this.ForExport[row].ObjectID.ToString ();
                case 1: return this.ForExport[row].AbonentName ?? "";
                case 2: return this.ForExport[row].DN ?? "";
                case 3: return this.ForExport[row].AuxID ?? "";
                case 4: return this.ForExport[row].CategoryName ?? "";
                case 5: return this.ForExport[row].Credit.ToString ();
                case 6: return this.ForExport[row].Debit.ToString ();
                case 7: return this.ForExport[row].LimitingGroupId.ToString ();
                // A missing LastRestrictDate is exported as an empty cell rather than the text of
                // a null.
                case 8: return this.ForExport[row].LastRestrictDate?.ToString ()??"";
                case 9: return this.ForExport[row].DepartmentName ?? "";
                // Any column outside 0–9 exports as an empty string instead of throwing.
                default: return string.Empty;
            }
        }

        public Type GetCellType (int row, int column) => typeof (string);

        public int GetColumnHeadersHeight() => 30;

        public string GetColumnName (int column) => this.ColumnHeaders[column];

        /// <summary>
        /// Visibility is looked up by position in the list returned by GetTableColumns, so the
        /// order of that list must match the order of ColumnHeaders.
        /// </summary>
        public bool GetColumnVisible (int column) => this.GetTableColumns()[column];

        public int GetColumnWidth (int column)
        {
            // Formats other than PDF use a fixed width of 250 per column.
            if (this.Format != ExportTo.Pdf)
                return 250;

            // For PDF, 800 is split evenly across the visible columns using integer division. With
            // 4 visible columns each is 200 wide; with 3 visible columns each is 266.
            return 800 / this.GetTableColumns().Count (x => x);
        }

        public int GetRowHeight (int row) => 20;

        public bool GetRowVisible (int row) => true;

        public ExportExportStyle GetTableStyle() => this.Style.Value.GetRegularStyle();
    }
}
