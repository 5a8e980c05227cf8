/*
 * Keeps an in-memory list of dictionary entries (ID, type and value) loaded through the data
 * layer's Dictionary class, and exposes that list as a three-column export table. DictionaryList
 * stays null until LoadDictionaries creates it, so members that read it fail before the first
 * load. Each database call opens its own connection. The add, edit and delete methods also adjust
 * the cached list, but RenameDictionary changes only the database. UpdateDictionaryNames derives
 * the distinct type names from the cache, and the export members read the cache by row index.
 */
using Microsoft.Data.SqlClient;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Export;
using QuataRo.Tariscope.WebAdministration.Models;
using QuataRo.Tariscope.WebAdministration.Settings;
using System;
using System.Collections.Generic;
using System.Linq;

namespace QuataRo.Tariscope.WebAdministration.Managers
{
    public class DictionaryManager : IExport, ITariscopeExportTable
    {
        
        /// <summary>
        /// The cache of every entry, filled by LoadDictionaries. Entries that share a Type form one
        /// dictionary.
        /// </summary>
        private List<DictionaryModel> DictionaryList { get; set; }
        /// <summary>
        /// Filled only by UpdateDictionaryNames, so it lags behind cache changes until that method
        /// runs again.
        /// </summary>
        public List<string> DictionaryNamesList { get; set; }

        #region Public Methods
        public bool DeleteValue(int id)
        {
            using (SqlConnection conn = TariscopeSettings.Connection.GetConnection())
            {
                var Dictionary = new Dictionary(conn);
                bool result = Dictionary.Delete(id);
                int removed = 0;
                if (result)
                {
                    removed = DictionaryList.RemoveAll(x => x.ID == id);
                }
                // Returns true only when the database delete succeeded and exactly one cached
                // entry had that ID. An uncached ID gives false even though the database row is
                // gone.
                return result && removed == 1;
               
            }
        }

        public bool IsLastValue(int id)
        {
            var item = DictionaryList.FirstOrDefault(x => x.ID == id);
            if (item == null) return false;
            var itemsList = DictionaryList.FindAll(x => x.Type == item.Type);
            // Counts the cached entries with the same Type. For example, a type with a single
            // entry gives true, and an unknown ID gives false.
            return itemsList.Count <= 1;
        }
        public bool EditValue(int id, string value)
        {
            var item = DictionaryList.FirstOrDefault(x => x.ID == id);
            if (item == null) return false;
            // The cached value changes before the database Save, so if Save returns false the
            // cache still holds the new text.
            item.Value = value;
            using (SqlConnection conn = TariscopeSettings.Connection.GetConnection())
            {
                Dictionary Dictionary = new Dictionary(conn);
                return Dictionary.Save(id, value);
            }
        }

        public bool AddValue(string type, string value, bool AddToDic = true)
        {
            using (SqlConnection conn = TariscopeSettings.Connection.GetConnection())
            {
                Dictionary Dictionary = new Dictionary(conn);
                int val = Dictionary.Add(type, value);
                // A positive result from Add is taken as the new row's ID. With AddToDic false,
                // the row is still written to the database, but the cache is left alone and the
                // method returns false.
                if (val > 0 && AddToDic)
                {
                    DictionaryList.Add(new DictionaryModel { ID = val, Type = type, Value = value });
                    return true;
                }
                return false;
            }
        }

        public bool DeleteDictionary(string type)
        {
            using (SqlConnection conn = TariscopeSettings.Connection.GetConnection())
            {
                Dictionary Dictionary = new Dictionary(conn);
                // Deletes each cached entry of the type one at a time and ignores each Delete
                // result. The return value reflects only cache removal: true when at least one
                // entry of that type was cached.
                foreach (var item in DictionaryList)
                {
                    if (item.Type == type)
                    {
                        Dictionary.Delete(item.ID);
                    }
                }
                return DictionaryList.RemoveAll(x => x.Type == type) > 0;
            }
        }

        public List<DictionaryModel> GetValues(string type)
        {
            // A null, empty or whitespace type selects the entries whose own Type is null, empty
            // or whitespace. FindAll returns a new list, so callers cannot change the cache
            // through it.
            if (!string.IsNullOrWhiteSpace(type))
            {
                return DictionaryList.FindAll(x => x.Type == type);
            }
            return DictionaryList.FindAll(x => string.IsNullOrWhiteSpace(x.Type));
        }

        public string GetValue(int id)
        {
            // An unknown ID and an entry with a null Value both give "".
            return DictionaryList.FirstOrDefault(x => x.ID == id)?.Value ?? "";
        }

        public void LoadDictionaries()
        {
            // The first call creates the list. Later calls clear it so that a reload does not
            // duplicate entries.
            if (DictionaryList == null)
            {
                DictionaryList = new List<DictionaryModel>();
            } else
            {
                DictionaryList.Clear();
            }
            using (SqlConnection conn = TariscopeSettings.Connection.GetConnection())
            {

                Dictionary Dictionary = new Dictionary(conn);
                // Load gives the items whose Key values drive the reload, and Details(-1, key)
                // gives the entries actually cached for each key.
                List<DictionaryItem> list = Dictionary.Load();
                foreach (var item in list)
                {
                    List<DictionaryItem> snglList = Dictionary.Details(-1, item.Key);
                    foreach (var langitem in snglList)
                    {
                        DictionaryList.Add(new DictionaryModel { ID = langitem.ID, Type = langitem.Key, Value = langitem.Value });
                    }
                }

            }
        }
        public bool AddDictionary(string type)
        {
            using (SqlConnection conn = TariscopeSettings.Connection.GetConnection())
            {

                Dictionary Dictionary = new Dictionary(conn);
                // Adds an entry with an empty value so the new type exists. The cache entry is
                // added even when the returned ID is not positive, while the return value reports
                // id > 0.
                int id = Dictionary.Add(type, String.Empty);
                DictionaryList.Add(new DictionaryModel { ID = id, Type = type, Value = "" });
                return id > 0;
            }
        }

        public void RenameDictionary(string oldType, string newType)
        {
            using (SqlConnection conn = TariscopeSettings.Connection.GetConnection())
            {

                Dictionary Dictionary = new Dictionary(conn);
                // Each entry of oldType is deleted and added again under newType with the same
                // value, which gives it the new ID from Add. The cache keeps oldType and the old
                // IDs until LoadDictionaries runs.
                foreach (var item in DictionaryList)
                {
                    if (item.Type == oldType)
                    {
                        Dictionary.Delete(item.ID);
                        Dictionary.Add(newType, item.Value);
                    }
                }

            }
        }

        public bool IsFreeName(string type)
        {
            // Uses ordinal string ==, so "Main" and "main" count as different names.
            return DictionaryList.FirstOrDefault(x => x.Type == type) == null;
        }





        public void UpdateDictionaryNames()
        {
            if (DictionaryNamesList == null)
            {
                DictionaryNamesList = new List<string>();
            }
            else
            {
                DictionaryNamesList.Clear();
            }
            // Orders by type and then removes duplicates. For example, cached types B, A, B yield
            // A and B.
            DictionaryNamesList.AddRange(DictionaryList.OrderBy(item => item.Type).Select(item => item.Type).Distinct().ToList());
        }


        #endregion

        #region Export

        public ExportTo Format { get; set; }
        /// <summary>
        /// Header order matches the column cases in GetCellText: 0 ID, 1 Type, 2 Value.
        /// </summary>
        public string[] ColumnHeaders = new string[] { "ID", "Type", "Value" };
        public Lazy<ExportStyleWraper> Style { get; set; } = new Lazy<ExportStyleWraper>();

        public int ColumnsCount => 3;

        /// <summary>
        /// One export row per cached entry, in cache order.
        /// </summary>
        public int RowsCount => DictionaryList.Count;

        /// <summary>
        /// Columns 1 (Type) and 2 (Value) are text; the ID column is reported as int.
        /// </summary>
        public Type GetCellType(int row, int column)
        {
            if (column == 1 || column == 2)
            {
                return typeof(string);
            }
            return typeof(int);
        }

        public string GetColumnName(int column)
        {
            // A column outside 0–2 throws IndexOutOfRangeException.
            return ColumnHeaders[column];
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
        /// The row indexes the cache directly, and any column other than 0–2 yields "".
        /// </summary>
        public string GetCellText(int row, int column)
        {
            switch (column)
            {
                case 0:
                    return DictionaryList[row].ID.ToString();
                case 1:
                    return DictionaryList[row].Type ?? "";
                case 2:
                    return DictionaryList[row].Value ?? "";
                default:
                    return "";
            }
        }

        public ExportStyle GetTableStyle()
        {
            // Style is a Lazy, so the style wrapper is created on its first use here or in
            // GetCellStyle.
            return Style.Value.GetRegularStyle();
        }

        public ExportStyle GetCellStyle(int row, int column)
        {
            // Row -1 gets the head style; every other row gets the regular style.
            if (row == -1)
            {
                return Style.Value.GetHeadStyle();
            }
            return Style.Value.GetRegularStyle();
        }
        #endregion


    }
}
