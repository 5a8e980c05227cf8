/*
 * Manages communication nodes for the web administration. It reads and writes node-related
 * settings as text properties, counts telephone codes and cached entries, clears the cache by age,
 * and adds, renames and deletes nodes. It builds node lists and menus filtered by permission
 * dictionaries, sorts and searches those lists, and exposes a node list as a five-column export
 * table. Each method that touches the database opens its own connection and disposes it before
 * returning, so no connection is shared between calls. The export members read ForExport, which
 * must be assigned before RowsCount or GetCellText is used.
 */
using Microsoft.Data.SqlClient;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Export;
using QuataRo.Tariscope.WebAdministration.Models.Nodes;
using QuataRo.Tariscope.WebAdministration.Settings;
using System;
using System.Collections.Generic;
using System.Linq;

namespace QuataRo.Tariscope.WebAdministration.Managers.Nodes
{
    public class CommunicationNodesManager : CookieBase<Node>, IExport, ITariscopeExportTable
    {
        public CommunicationNodesManager()
            : base("CommunicationNodes")
        {
        }

        /// <summary>
        /// Header order matches the column indices in GetCellText (0 name through 4 ID).
        /// ColumnsCount is fixed at 5, so all three must change together.
        /// </summary>
        public string[] ColumnName = new string[]
                                     {
                                         "Node name",
                                         "Abonents",
                                         "Extensions",
                                         "Equpment count",
                                         "ID"
                                     };

        /// <summary>
        /// A null argument leaves its property untouched. AutoAccountID is written only when
        /// UseAccounts is supplied. ControlLimiting is stored as given, while GetSettings maps it
        /// back through the limits table, so it should be one of that table's values.
        /// </summary>
        public void SetSettings(int? UseAccounts, int? ControlLimiting, int? Raiting, bool AutoAccountID)
        {
            using (SqlConnection c = TariscopeSettings.Connection.GetConnection()) {
                if (UseAccounts != null) {
                    Properties.SetProperty(c, "UPDATEACCOUNTS", UseAccounts.Value.ToString(), "UPDATEACCOUNTS");
                    // bool.ToString yields "True" or "False", which bool.Parse in GetSettings
                    // reads back.
                    Properties.SetProperty(c, "AUTOASSIGNEDACCOUNTID", AutoAccountID.ToString(), "Is AccountId assigned automatically?");
                }
                if (ControlLimiting != null) {
                    Properties.SetProperty(c, "UPDATEDEBITS", ControlLimiting.Value.ToString(), "UPDATEDEBITS");
                }
                if (Raiting != null) {
                    Properties.SetProperty(c, "TARIFF", Raiting.Value.ToString(), "Enable or disable secondary tarification");
                }
            }
        }

        /// <summary>
        /// UseAccounts is collapsed so that any positive stored number becomes 1 and anything else
        /// becomes 0. ControlLimiting is returned as an index, not the stored value: a stored 3
        /// comes back as 4, and a value missing from the table gives -1. The Parse calls throw if a
        /// stored text is not a number or boolean.
        /// </summary>
        public NodeSettingsModel GetSettings()
        {
            using (SqlConnection c = TariscopeSettings.Connection.GetConnection())
                return new NodeSettingsModel() {
                    UseAccounts = int.Parse(Properties.GetProperty(c, "UPDATEACCOUNTS")) > 0 ? 1 : 0,
                    ControlLimiting = LimitingValueToIndex(int.Parse(Properties.GetProperty(c, "UPDATEDEBITS"))),
                    Raiting = int.Parse(Properties.GetProperty(c, "TARIFF")),
                    AutoAccountID = bool.Parse(Properties.GetProperty(c, "AUTOASSIGNEDACCOUNTID"))
                };
        }

        /// <summary>
        /// COUNT(ID) counts only rows whose ID is not NULL. ExecuteScalar's result is converted to
        /// int.
        /// </summary>
        public int GetTelephones()
        {
            using (SqlConnection c = TariscopeSettings.Connection.GetConnection())
            using (SqlCommand s = MSSQL.NewQuery(c, "SELECT COUNT(ID) FROM TelephoneCodes"))
                return Convert.ToInt32(s.ExecuteScalar());
        }

        public int GetTelephonesInCache()
        {
            using (SqlConnection c = TariscopeSettings.Connection.GetConnection())
            using (SqlCommand s = MSSQL.NewQuery(c, "SELECT COUNT(Telephone) FROM TelephoneCodesCache"))
                return Convert.ToInt32(s.ExecuteScalar());
        }

        /// <summary>
        /// Type 0, and any value other than 1–3, trims entries older than one month from now. Type
        /// 1 uses six months and type 2 one year. Type 3 calls the overload without a date. The
        /// DAL's return value is passed through unchanged.
        /// </summary>
        public int ClearCache(int Type)
        {
            using (SqlConnection c = TariscopeSettings.Connection.GetConnection()) {
                switch(Type) {
                    case 0: // Drop 1 months
                        return DAL.TelephoneCodes.Instance(c).ClearTelephonesCache(DateTime.Now.AddMonths(-1));
                    case 1: // Drop 6 months
                        return DAL.TelephoneCodes.Instance(c).ClearTelephonesCache(DateTime.Now.AddMonths(-6));
                    case 2: // Drop 1 year
                        return DAL.TelephoneCodes.Instance(c).ClearTelephonesCache(DateTime.Now.AddYears(-1));
                    case 3:
                        return DAL.TelephoneCodes.Instance(c).ClearTelephonesCache();
                    default: // Drop 1 month
                        return DAL.TelephoneCodes.Instance(c).ClearTelephonesCache(DateTime.Now.AddMonths(-1));
                }
            }
        }

        /// <summary>
        /// An id of zero or below from the DAL is treated as failure, and null is returned. On
        /// success, the first department loaded for the new id is renamed to the node name and
        /// saved; if none exists, that step is skipped. The node is then re-read so the caller gets
        /// the stored state.
        /// </summary>
        public Node Add(string NodeName, string PBXName)
        {
            using (SqlConnection c = TariscopeSettings.Connection.GetConnection()) {
                DAL.Nodes nodes = DAL.Nodes.Instance(c);
                int id = nodes.Add(NodeName, PBXName);
                if (id <= 0) {
                    return null;
                }
                Departments departments = Departments.Instance(c);
                Department d = departments.Load(id, true).FirstOrDefault();
                if (d != null) {
                    d.Name = NodeName;
                    departments.Save(d);
                }
                return nodes.Details(id);
            }
        }

        /// <summary>
        /// Builds a menu model for one node, with every PBX loaded for it and no permission
        /// filtering.
        /// </summary>
        public NodeMenuModel GetNodeForAdd(int ID)
        {
            using (SqlConnection c = TariscopeSettings.Connection.GetConnection()) {
                Node n = DAL.Nodes.Instance(c).Details(ID);
                PBXs pbx = PBXs.Instance(c);
                NodeMenuModel model = new NodeMenuModel(){ ID = n.ID, Name = n.Name };
                foreach(PBX p in pbx.Load(n)) {
                    model.Devices.Add(p.ID, p.Name);
                }
                return model;
            }
        }

        /// <summary>
        /// An unknown ID returns silently without saving anything.
        /// </summary>
        public void Rename(int ID, string Name)
        {
            using (SqlConnection c = TariscopeSettings.Connection.GetConnection()) {
                DAL.Nodes nodes = DAL.Nodes.Instance(c);
                Node node = nodes.Details(ID);
                if (node == null) {
                    return;
                }
                nodes.Save(node.ID, Name, null);
            }
        }

        /// <summary>
        /// Returns whatever the DAL reports. The false default stands only if the DAL call is never
        /// reached.
        /// </summary>
        public bool Delete(int ID)
        {
            bool done = false;
            using (SqlConnection c = TariscopeSettings.Connection.GetConnection()) {
                done = DAL.Nodes.Instance(c).Delete(ID);
            }
            return done;
        }

        /// <summary>
        /// Admins receive every node. Other callers receive only nodes whose ID maps to true, so an
        /// absent key and a false value both exclude the node. Because of the short-circuit, nodes
        /// is never read when IsAdmin is true.
        /// </summary>
        public List<Node> LoadNodes(bool IsAdmin, Dictionary<int, bool> nodes)
        {
            List<Node> list = new List<Node>();
            using (SqlConnection c = TariscopeSettings.Connection.GetConnection()) {
                foreach (Node node in DAL.Nodes.Instance(c).Load()) {
                    if (IsAdmin || (nodes.ContainsKey(node.ID) && nodes[node.ID])) {
                        list.Add(node);
                    }
                }
            }
            return list;
        }

        /// <summary>
        /// Filters at two levels: nodes through the nodes dictionary, then each node's PBXs through
        /// devs. Admins bypass both. A permitted node with no permitted devices still appears, with
        /// empty Devices. Any exception is logged, and the items built before it are returned, so
        /// the menu may be partial.
        /// </summary>
        public List<NodeMenuModel> GetMenuEntry(bool IsAdmin, Dictionary<int, bool> nodes, Dictionary<int, bool> devs)
        {
            List<NodeMenuModel> menuList = new List<NodeMenuModel>();
            try {
                using (SqlConnection c = TariscopeSettings.Connection.GetConnection()) {
                    PBXs pbx = PBXs.Instance(c);
                    foreach (Node node in DAL.Nodes.Instance(c).Load()) {
                        if (IsAdmin || (nodes.ContainsKey(node.ID) && nodes[node.ID])) {
                            NodeMenuModel item = new NodeMenuModel() {
                                ID = node.ID,
                                Name = node.Name,
                            };
                            foreach(PBX p in pbx.Load(node)) {
                                if (IsAdmin || (devs.ContainsKey(p.ID) && devs[p.ID])) {
                                    item.Devices.Add(p.ID, p.Name);
                                }
                            }
                            menuList.Add(item);
                        }
                    }
                }
            } catch (Exception e) {
                Logger.Exception(e);
            }
            return menuList;
        }

        /// <summary>
        /// Registers no columns; the dictionary is left empty.
        /// </summary>
        public override void InitColumns()
        {
            Columns = new Dictionary<string, bool>();
        }

        /// <summary>
        /// An unrecognised or null SortColumnName returns the same list instance unsorted; the
        /// other cases return a new list. OrderBy is stable, so equal keys keep their input order.
        /// </summary>
        public override List<Node> Sort(List<Node> list)
        {
            switch(SortColumnName) {
                case "ID":
                    return IsAsc ? list.OrderBy(item => item.ID).ToList() : list.OrderByDescending(item => item.ID).ToList();
                case "Name":
                    return IsAsc ? list.OrderBy(item => item.Name).ToList() : list.OrderByDescending(item => item.Name).ToList();
                case "EquipmentCount":
                    return IsAsc ? list.OrderBy(item => item.EquipmentCount).ToList() : list.OrderByDescending(item => item.EquipmentCount).ToList();
                case "ActiveAbonentsCount":
                    return IsAsc ? list.OrderBy(item => item.ActiveAbonentsCount).ToList() : list.OrderByDescending(item => item.ActiveAbonentsCount).ToList();
                case "ActiveExtensionsCount":
                    return IsAsc ? list.OrderBy(item => item.ActiveExtensionsCount).ToList() : list.OrderByDescending(item => item.ActiveExtensionsCount).ToList();
                default:
                    return list;
            }
        }

        /// <summary>
        /// Null or whitespace input returns the list itself. Otherwise the ID is matched as decimal
        /// text and the name case-insensitively, both as substrings. For example, "2" matches IDs
        /// 2, 12 and 20.
        /// </summary>
        public List<Node> Search(List<Node> list, string Search)
        {
            if(string.IsNullOrWhiteSpace(Search)) {
                return list;
            }
            List<Node> temp = new List<Node>();
            Search = Search.ToLower();
            foreach (Node node in list) {
                if (node.ID.ToString().Contains(Search) || node.Name.ToLower().Contains(Search)) {
                    temp.Add(node);
                }
            }
            return temp;
        }

        /// <summary>
        /// Maps a stored limiting value to its position in the table. Values 3 and 4 sit out of
        /// numeric order, so value 4 gives index 3 and value 3 gives index 4. Any value not in the
        /// table gives -1.
        /// </summary>
        private int LimitingValueToIndex(int Value)
        {
            int[] limits = new int[] { 0, 1, 2, 4, 3, 7 };
            return Array.IndexOf(limits, Value);
        }

        /// <summary>
        /// Inverse of LimitingValueToIndex. Index 4 returns 3. An index outside 0–5 throws
        /// IndexOutOfRangeException.
        /// </summary>
        public int IndexToLimitingValue(int Index)
        {
            int[] limits = new int[] { 0, 1, 2, 4, 3, 7 };
            return limits[Index];
        }

        /// <summary>
        /// The rows served by the export members. RowsCount and GetCellText index into it directly.
        /// </summary>
        public List<Node> ForExport { get; set; }

        /// <summary>
        /// The wrapper is created on the first access to Value and then shared by GetTableStyle and
        /// GetCellStyle.
        /// </summary>
        public Lazy<ExportStyleWraper> Style { get; set; } = new Lazy<ExportStyleWraper>();

        public ExportTo Format { get; set; }

        /// <summary>
        /// Must equal the length of ColumnName and the number of cases in GetCellText.
        /// </summary>
        public int ColumnsCount { get => 5; }

        public int RowsCount { get => ForExport.Count; }

        public Type GetCellType(int row, int column)
        {
            return typeof(string);
        }

        public string GetColumnName(int column)
        {
            return ColumnName[column];
        }

        public int GetColumnWidth(int column)
        {
            return 250;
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
        /// Columns follow ColumnName's order. A null node name becomes an empty string, and a
        /// column outside 0–4 also yields an empty string. The counts and the ID are rendered with
        /// ToString.
        /// </summary>
        public string GetCellText(int row, int column)
        {
            switch(column)
            {
                case 0:
                    return ForExport[row].Name ?? "";
                case 1:
                    return ForExport[row].ActiveAbonentsCount.ToString();
                case 2:
                    return ForExport[row].ActiveExtensionsCount.ToString();
                case 3:
                    return ForExport[row].EquipmentCount.ToString();
                case 4:
                    return ForExport[row].ID.ToString();
            }
            return string.Empty;
        }

        public ExportStyle GetTableStyle()
        {
            return Style.Value.GetRegularStyle();
        }

        /// <summary>
        /// Row -1 denotes the header row and gets the head style; every data row gets the regular
        /// style.
        /// </summary>
        public ExportStyle GetCellStyle(int row, int column)
        {
            if (row == -1)
                return Style.Value.GetHeadStyle();
            else
                return Style.Value.GetRegularStyle();
        }

    }
}
