/*
 * Static helpers that pass department and department-credit work to the data layer, opening a new
 * connection from TariscopeSettings for each call. GetAll(TreeGridModel) reads departments and
 * shapes them into anonymous rows for a tree grid. GetDepartmentById pairs a department with its
 * credit rows and replaces each credit's category ID with a category name for display. Deleting a
 * department removes its DepartmentHeads rows before the department itself.
 */
using Microsoft.Data.SqlClient;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Models;
using QuataRo.Tariscope.WebAdministration.Settings;
using System.Collections.Generic;
using System.Linq;

namespace QuataRo.Tariscope.WebAdministration.Managers
{
    public class DepartmentsManager
    {
        public static IEnumerable<object> GetAll(TreeGridModel model)
        {
            List<Department> departments = new List<Department>();
            // TryParse leaves parentId at 0 for null, empty or non-numeric input, so "abc" and "0"
            // both take the Load call with no argument; a value such as "7" loads with a
            // Department whose ID is 7.
            int.TryParse(model.ParentId, out int parentId);
            using (SqlConnection conn = TariscopeSettings.Connection.GetConnection())
            {
                if (parentId == 0)
                {
                    departments = Departments.Instance(conn).Load();
                }
                else
                {
                    departments = Departments.Instance(conn).Load(new Department() { ID = parentId });
                }
            }
            // Select is deferred, so the projection runs only when the caller enumerates it, after
            // the connection is already closed. parentValue is null when ParentID is 0, and
            // hasChildren is true only for a positive DepartmentsCount (3 gives true, 0 gives
            // false).
            return departments.Select(d =>
                new
                {
                    id = d.ID,
                    parentValue = d.ParentID == 0 ? null : d.ParentID.ToString(),
                    name = d.Name,
                    departmentsCount = d.DepartmentsCount,
                    abonentsCount = d.AbonentsCount,
                    hasChildren = d.DepartmentsCount > 0
                });
        }

        public static List<Department> GetAll()
        {
            List<Department> departments = new List<Department>();
            using (SqlConnection conn = TariscopeSettings.Connection.GetConnection())
            {

                departments = Departments.Instance(conn).Load();

            }

            // ToList hands the caller a new list rather than the one Load returned.
            return departments.ToList();
        }


        public static void DeleteDepartment(int ID)
        {
            using (SqlConnection conn = TariscopeSettings.Connection.GetConnection())
            {
                // The heads rows go first and the department is deleted second, on one connection.
                // No transaction is opened, so if Delete throws, the heads rows are already
                // removed.
                MSSQL.NewQuery(conn, "DELETE FROM DepartmentHeads WHERE DepartmentID = " + ID.ToString(), 30).ExecuteNonQuery();
                Departments.Instance(conn).Delete(ID);
            }
        }


        public static void CreateDepartment(Department department)
        {
            using (SqlConnection conn = TariscopeSettings.Connection.GetConnection())
            {
                // Add receives only the ID and the name. Description and Address are copied onto
                // the object it returns and written by a second Save call.
                var dep = Departments.Instance(conn).Add(department.ID, department.Name);
                dep.Description = department.Description;
                dep.Address = department.Address;
                Departments.Instance(conn).Save(dep);
            }
        }


        public static void EditDepartment(Department department)
        {
            using (SqlConnection conn = TariscopeSettings.Connection.GetConnection())
            {
                Departments.Instance(conn).Save(department);
            }
        }


        /// <summary>
        /// Returns a two-element list: index 0 is the Department and index 1 is the
        /// List&lt;DepartmentCreditsVM&gt; built below.
        /// </summary>
        public static List<object> GetDepartmentById(int id)
        {
            List<DepartmentCreditsVM> list = new List<DepartmentCreditsVM>();
            List<AbonentCredit> dcList;
            Department department;
            using (SqlConnection conn = TariscopeSettings.Connection.GetConnection())
            {
                department = Departments.Instance(conn).Details(id);
                // Categories come from CategoriesManager, not from this method's connection, and
                // they are used to turn a credit's numeric CategoryID into a name.
                List<Category> categs = CategoriesManager.GetCategories();
                dcList = DepartmentCredits.Instance(conn).Load(id);
                string cname = "";
                for (int i = 0; i < dcList.Count; i++)
                {
                    // A null or 0 CategoryID shows as "All categories". Any other value must match
                    // a loaded category, because First throws InvalidOperationException when none
                    // does.
                    if (dcList[i].CategoryID != null && dcList[i].CategoryID != 0)
                    {
                        cname = categs.First(c => c.ID == dcList[i].CategoryID).Name;
                    }
                    else
                    {
                        cname = "All categories";
                    }
                    // The view model's CategoryID holds the display name, while CategoryIDNum
                    // keeps the numeric ID. The restrict type and status become their enum
                    // ToString text.
                    list.Add(new DepartmentCreditsVM
                    {
                        Credit = dcList[i].Credit,
                        Debit = dcList[i].Debit,
                        CategoryID = cname,
                        RestrictType = dcList[i].RestrictType.ToString(),
                        RestrictStatus = dcList[i].RestrictStatus.ToString(),
                        ID = dcList[i].ID,
                        RestrictClass = dcList[i].RestrictClass,
                        CategoryIDNum = dcList[i].CategoryID

                    });
                }
            }
            return new List<object>() { department, list };
        }


        public static void AddDC(int depid, DepartmentCreditsVM dvm)
        {
            RestrictType rt = RestrictType.Money;
            // Only the exact string "0" gives Money; any other value, null included, gives
            // Seconds.
            if (dvm.RestrictType == "0") { rt = RestrictType.Money; } else { rt = RestrictType.Seconds; }
            using (SqlConnection conn = TariscopeSettings.Connection.GetConnection())
            {
                // A failure in Add is passed on to the caller.
                try
                {
                    DepartmentCredits.Instance(conn).Add(depid, dvm.CategoryIDNum, dvm.Credit, rt, dvm.RestrictClass);
                }
                catch 
                {
                    throw;
                }
            }
        }


        public static void EditDC(int depid, DepartmentCreditsVM dvm)
        {
            using (SqlConnection conn = TariscopeSettings.Connection.GetConnection())
            {
                // Only the DepartmentID, CategoryID, Credit, RestrictClass and ID members are set.
                // All other AbonentCredit members stay as its constructor leaves them when Save is
                // called.
                DepartmentCredits.Instance(conn).Save(new AbonentCredit()
                {
                    DepartmentID = depid,
                    CategoryID = dvm.CategoryIDNum,
                    Credit = dvm.Credit,
                    RestrictClass = dvm.RestrictClass,
                    ID = dvm.ID
                });
            }
        }

        public static void DeleteDC(int id)
        {
            using (SqlConnection conn = TariscopeSettings.Connection.GetConnection())
            {
                DepartmentCredits.Instance(conn).Delete(id);
            }
        }
    }
}
