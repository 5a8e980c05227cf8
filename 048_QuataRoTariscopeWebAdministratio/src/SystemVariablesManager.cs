/*
 * Manages key–description–value variables held by DAL.Properties. LoadVars fills Vars from the
 * database. UpdateSearchPool filters Vars by Search into SearchPool, and the export members read
 * only SearchPool, so both must run before exporting. Add, edit and delete write straight to the
 * database and leave Vars unchanged, so callers reload to see the effect. Sort orders a list by
 * the column and direction held in the inherited SortColumnName and IsAsc.
 */
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Export;
using QuataRo.Tariscope.WebAdministration.Models;
using QuataRo.Tariscope.WebAdministration.Settings;
using System;
using System.Collections.Generic;
using System.Linq;

namespace QuataRo.Tariscope.WebAdministration.Managers
{
    public class SystemVariablesManager : CookieBase<SystemVariableModel>, IExport, ITariscopeExportTable
    {
        public string Search { get; set; }
        public Lazy<ExportStyleWraper> Style { get; set; } = new Lazy<ExportStyleWraper>();
        public List<SystemVariableModel> Vars { get; set; }
        public List<SystemVariableModel> SearchPool { get; set; }
        /// <summary>
        /// The order matches the column indexes in GetCellText and the names Sort accepts.
        /// </summary>
        public string[] ColumnHeaders = new string[] { "Key", "Description", "Value"  };
        public SystemVariablesManager() : base("SystemVariables")
        {

        }
        public override void InitColumns()
        {
            this.Columns = new Dictionary<string, bool>();
        }

        /// <summary>
        /// A name other than these three returns the same list instance unsorted. The string
        /// ordering uses the default, culture-sensitive comparer.
        /// </summary>
        public override List<SystemVariableModel> Sort(List<SystemVariableModel> list)
        {
            switch (this.SortColumnName)
            {
                case "Key":
                    {
                        if (this.IsAsc)
                        {
                            return list.OrderBy(item => item.Key).ToList();
                        }
                        return list.OrderByDescending(item => item.Key).ToList();
                    }
                case "Description":
                    {
                        if (this.IsAsc)
                        {
                            return list.OrderBy(item => item.Description).ToList();
                        }
                        return list.OrderByDescending(item => item.Description).ToList();
                    }
                case "Value":
                    {
                        if (this.IsAsc)
                        {
                            return list.OrderBy(item => item.Value).ToList();
                        }
                        return list.OrderByDescending(item => item.Value).ToList();
                    }
                default :
                    {
                        return list;
                    }
            }
        }
        public bool DeleteVar(string key)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
               return  DAL.Properties.Delete(con, key);
            }
        }
        /// <summary>
        /// EditVar and AddVar make the same SetProperty call. Whether a key is new is decided only
        /// by the caller, for example with IsFreeName against the loaded Vars.
        /// </summary>
        public bool EditVar(string key, string newValue, string description)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                return DAL.Properties.SetProperty(con, key, newValue, description);
            }
        }
        /// <summary>
        /// Keys are compared with ==, which is ordinal and case-sensitive. The method returns null
        /// when no key matches and relies on LoadVars having filled Vars.
        /// </summary>
        public SystemVariableModel GetVariable(string key)
        {
            return this.Vars.FirstOrDefault(x => x.Key == key);
        }
        /// <summary>
        /// Checks only the in-memory Vars, so a variable added since the last LoadVars is not seen.
        /// </summary>
        public bool IsFreeName(string key)
        {
            return this.Vars.FirstOrDefault(x => x.Key == key) == null;
        }
        public bool AddVar(string key, string value, string description)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                return DAL.Properties.SetProperty(con, key, value, description);
            }
        }
        /// <summary>
        /// The existing list is cleared rather than replaced, so the same list object is kept
        /// across reloads.
        /// </summary>
        public void LoadVars()
        {
            if(this.Vars == null)
            {
                this.Vars = new List<SystemVariableModel>();
            }
            else
            {
                this.Vars.Clear();
            }
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                foreach(var item in DAL.Properties.List(con))
                {
                    this.Vars.Add(new SystemVariableModel()
                    {
                        Key = item.Key,
                        Value = item.Value,
                        Description = item.Description
                    });
                }
            }
        }

        public void UpdateSearchPool()
        {
            if(this.SearchPool == null)
            {
                this.SearchPool = new List<SystemVariableModel>();
            }
            else
            {
                this.SearchPool.Clear();
            }
            foreach (var item in Vars)
            {
                bool keyContainsSearch = false;
                bool descContainsSearch = false;
                bool valContainsSearch = false;
                // An empty or whitespace Search keeps every item. Otherwise an item is kept if the
                // lower-cased text appears in its key, description or value. For example, "tar"
                // matches the key "TARIFF".
                if(String.IsNullOrWhiteSpace(this.Search))
                {
                    keyContainsSearch = true;
                }
                else
                {
                    keyContainsSearch = item.Key.ToLower().Contains(this.Search.ToLower());
                    descContainsSearch = item.Description.ToLower().Contains(this.Search.ToLower());
                    valContainsSearch = item.Value.ToLower().Contains(this.Search.ToLower());
                }
                if (keyContainsSearch || descContainsSearch || valContainsSearch )
                {
                    this.SearchPool.Add(item);
                }
            }
        }
        #region Export
        public ExportTo Format { get; set; }

        /// <summary>
        /// Fixed at three to match ColumnHeaders.
        /// </summary>
        public int ColumnsCount => 3;

        public int RowsCount => SearchPool.Count;

        public Type GetCellType(int row, int column)
        {
            return typeof(string);
        }

        public string GetColumnName(int column)
        {
            return this.ColumnHeaders[column];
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
        /// Columns 0, 1 and 2 map to Key, Description and Value, with null shown as empty. Any
        /// other index gives "".
        /// </summary>
        public string GetCellText(int row, int column)
        {
            switch (column)
            {
                case 0:
                    {
                        return SearchPool[row].Key ?? "";
                    }
                case 1:
                    {
                        return SearchPool[row].Description ?? "";
                    }
                case 2:
                    {
                        return SearchPool[row].Value ?? "";
                    }
                default:
                    {
                        return "";
                    }
            }
        }

        public ExportStyle GetTableStyle()
        {
            return Style.Value.GetRegularStyle();
        }

        public ExportStyle GetCellStyle(int row, int column)
        {
            // Only row index -1 gets the head style. Data rows, counted from 0, get the regular
            // style.
            if (row == -1)
            {
                return Style.Value.GetHeadStyle();
            }
            return Style.Value.GetRegularStyle();
        }
        #endregion
    }
}
