/*
 * Manages call categories: it reads, filters, sorts, adds, edits and deletes them through the data
 * layer, opening a new connection for each call. Sort uses SortColumnName and IsAsc from the
 * CookieBase base class. The export members present CategoriesForExport as a three-column table,
 * so that list must be assigned before RowsCount or GetCellText is used. Only categories of type
 * Custom can be deleted. GetFraudCategory finds the category with Type 2 and creates one when none
 * exists.
 */
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Export;
using QuataRo.Tariscope.WebAdministration.Managers.Resources;
using QuataRo.Tariscope.WebAdministration.Models;
using QuataRo.Tariscope.WebAdministration.Settings;
using System.Collections.Generic;
using System.Linq;

namespace QuataRo.Tariscope.WebAdministration.Managers
{
    public class CategoriesManager: CookieBase<TariscopeCategoryModel>, IExport, ITariscopeExportTable
    {
        /// <summary>
        /// Header order matches GetCellText cases 0 to 2 and is read by GetColumnName.
        /// </summary>
        public string[] ColumnHeaders = new string[]
        {
            "ID",
            "Name",
            "Description"
        };

        /// <summary>
        /// The style wrapper is created on the first style request.
        /// </summary>
        public System.Lazy<ExportStyleWraper> Style { get; set; } = new System.Lazy<ExportStyleWraper>();

        public CategoriesManager() : base("Categories")
        {
        }

        /// <summary>
        /// Returns data-layer Category objects as loaded, unlike LoadCategories, which maps them to
        /// models.
        /// </summary>
        public static List<Category> GetCategories()
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                return (new Categories(con)).Load();
            }
        }

        /// <summary>
        /// Null until a caller assigns it; RowsCount and GetCellText dereference it.
        /// </summary>
        public List<TariscopeCategoryModel> CategoriesForExport { get; set; } = null;

        public override void InitColumns()
        {
            // An empty dictionary, so no column is registered here.
            Columns = new Dictionary<string, bool>();
        }

        /// <summary>
        /// An unknown or null column name returns the same list in its original order; a matched
        /// name returns a new sorted list, e.g. "Name" with IsAsc false yields names from Z to A.
        /// </summary>
        public override List<TariscopeCategoryModel> Sort(List<TariscopeCategoryModel> list)
        {
            switch (SortColumnName)
            {
                case "ID":
                    {
                        if (!IsAsc)
                            return list.OrderByDescending(item => item.ID).ToList();
                        else
                            return list.OrderBy(item => item.ID).ToList();
                    }
                case "Name":
                    {
                        if (!IsAsc)
                            return list.OrderByDescending(item => item.Name).ToList();
                        else
                            return list.OrderBy(item => item.Name).ToList();
                    }
                case "Description":
                    {
                        if (!IsAsc)
                            return list.OrderByDescending(item => item.Description).ToList();
                        else
                            return list.OrderBy(item => item.Description).ToList();
                    }
            }
            return list;
        }

        /// <summary>
        /// The search is a case-insensitive substring match on Name or Description, so "fax"
        /// matches "Fax lines"; a blank search keeps all categories. Type is not copied into the
        /// models here.
        /// </summary>
        public List<TariscopeCategoryModel> LoadCategories(string search)
        {
            var list = new List<TariscopeCategoryModel>();
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                var dt = new Categories(con).LoadList();
                foreach (var item in dt)
                {
                    if (item.ID == 1) continue;  //default
                    if (string.IsNullOrWhiteSpace(search))
                        list.Add(new TariscopeCategoryModel() { ID = item.ID, Name = item.Name, Description = item.Description });
                    else
                    {
                        if (item.Name.ToLower().Contains(search.ToLower()) || item.Description.ToLower().Contains(search.ToLower())) {
                            list.Add(new TariscopeCategoryModel() { ID = item.ID, Name = item.Name, Description = item.Description });
                        }
                    }
                }
            }
            return list;
        }

        public List<Category> LoadCategoriesTree()
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                return Categories.Instance(con).Load();
            }
        }

        /// <summary>
        /// Unlike LoadCategories, this keeps ID 1, applies no filter and copies Type as an int.
        /// </summary>
        public List<TariscopeCategoryModel> LoadAllCategories()
        {
            var list = new List<TariscopeCategoryModel>();
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                var dt = new Categories(con).LoadList();
                foreach (var item in dt)
                    list.Add(new TariscopeCategoryModel() { ID = item.ID, Name = item.Name, Description = item.Description, Type = (int)item.Type });
            }
            return list;
        }

        /// <summary>
        /// Returns the first row with Type = 2. When none exists and Exit is false, it saves a new
        /// Fraud category with localized text and then looks it up once more with Exit true, so a
        /// call inserts at most one row and returns null if the row is still not found.
        /// </summary>
        public Category GetFraudCategory(bool Exit = false)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                using (var cmd = MSSQL.NewQuery(con, "select * from Categories where Type = 2", 30))
                {
                    using (var reader = cmd.ExecuteReader())
                    {
                        if (reader.HasRows)
                        {
                            if (reader.Read()) return new Category(reader);
                        }
                    }
                }
            }
            if (Exit) return null;
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                var cat = new Category() { Name = Resource.Fraud, Description = Resource.FraudDesc, ParentID = null, Type = CategoryType.Fraud };
                cat.Save(con);
            }
            return GetFraudCategory(true);
        }

        public bool DeleteCategory(int ID)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                Category found = Categories.Instance(con).Details(ID);
                // Returns false for a missing category or any type other than Custom; otherwise it
                // returns the result of Delete.
                if (found == null || found.Type != CategoryType.Custom) return false;
                return found.Delete(con);
            }
        }

        public int AddCategory(string Name, string Description, int ParentID)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                Category cat = new Category() { Name = Name, Description = Description };
                // Zero or a negative ParentID makes the category top-level: 0 becomes null, while
                // 5 stays 5.
                cat.ParentID = (ParentID <= 0) ? null : (int?)ParentID;
                cat.Type = CategoryType.Custom;
                // Returns the value of Save unchanged; EditCategory treats a value above 0 as
                // success.
                return cat.Save(con);
            }
        }

        public int GetParentID(int ID)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                // Returns 0 both when the category is missing and when it has no parent.
                return Categories.Instance(con).Details(ID)?.ParentID ?? 0;
            }
        }

        /// <summary>
        /// Only Name and Description change; Type and ParentID keep their stored values.
        /// </summary>
        public bool EditCategory(int ID, string NewName, string NewDescription)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                Category found = Categories.Instance(con).Details(ID);
                if (found != null)
                {
                    found.Name = NewName;
                    found.Description = NewDescription;
                    return found.Save(con) > 0;
                }

                return false;
            }
        }

        /// <summary>
        /// Returns null when the ID is not found; Type is left unset in the model.
        /// </summary>
        public TariscopeCategoryModel GetCategory(int ID)
        {
            using (var con = TariscopeSettings.Connection.GetConnection())
            {
                //Category to edit
                Category ToEdit = Categories.Instance(con).Details(ID);
                if (ToEdit != null)
                    return new TariscopeCategoryModel() { ID = ToEdit.ID, Name = ToEdit.Name, Description = ToEdit.Description };

                return null;
            }
        }

        #region Excel

        public ExportTo Format { get; set; }

        public int ColumnsCount { get => 3; }

        public int RowsCount { get => CategoriesForExport.Count; }

        /// <summary>
        /// Column 0 holds the integer ID and every other column is text.
        /// </summary>
        public System.Type GetCellType(int row, int column)
        {
            if (column == 0) return typeof(int);
            return typeof(string);
        }
        public string GetColumnName(int column)
        {
            return ColumnHeaders[column];
        }


        /// <summary>
        /// Layout is fixed: every column is 200 wide, the header row 30 high and each data row 20
        /// high.
        /// </summary>
        public int GetColumnWidth(int column)
        {
            return 200;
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
        /// Null names or descriptions become empty strings, and any column outside 0 to 2 gives an
        /// empty string.
        /// </summary>
        public string GetCellText(int row, int column)
        {
            switch (column)
            {
                case 0: return CategoriesForExport[row].ID.ToString() ?? "";
                case 1: return CategoriesForExport[row].Name ?? "";
                case 2: return CategoriesForExport[row].Description ?? "";

                default: return "";
            }
        }

        public ExportStyle GetTableStyle()
        {
            return Style.Value.GetRegularStyle();
        }

        public ExportStyle GetCellStyle(int row, int column)
        {
            // Row -1 is the header and gets the head style; every data row gets the regular style.
            return (row == -1) ? Style.Value.GetHeadStyle() : Style.Value.GetRegularStyle();
        }

        #endregion Excel

    }
}
