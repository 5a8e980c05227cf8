/*
 * Builds the data for a browsable abonents directory from the Tariscope database: department
 * lists, each department's abonents with counts, breadcrumb trails, and a search by name or
 * number. GetRootDepartment and GetDepartmentById load departments through the Departments data
 * class. They then call GetAbonentsForDepartment once per listed department to fill AbonentsCount.
 * GetBreadcrumbsItems walks ParentID links upward to build the path shown for a department. Each
 * method opens and disposes its own connection from TariscopeSettings, so no connection or state
 * is shared between calls.
 */
using QuataRo.Shared.Components;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Models.PersonalArea;
using QuataRo.Tariscope.WebAdministration.Settings;
using Abonent = QuataRo.Tariscope.DAL.Abonent;
using System.Collections.Generic;
using System.Linq;

namespace QuataRo.Tariscope.WebAdministration.Managers.Managers.PersonalArea
{
    public class AbonentsDirectoryManager
    {
        /// <summary>
        /// Inline query used by GetAllAbonentsForDepartment; it returns only name, number and
        /// department ID per row, with no department name lookup.
        /// </summary>
        private const string SELECT_ALL_ABONENTS_BY_DEPARTMENT_ID = @"SELECT 
		                                                                FullName, 
		                                                                DN, 
		                                                                DepartmentID
	                                                                FROM 
		                                                                dbo.ab_mc_dns
	                                                                WHERE 
		                                                                DepartmentID = @departmentId";

        /// <summary>
        /// Concatenates the departments that Departments.Load returns for each node from Nodes, in
        /// node order, and marks the model as the root view by setting CurrentDepartmentId to 0;
        /// Abonents and BreadcrumbsPath are not assigned here.
        /// </summary>
        public AbonentsDirectoryModel GetRootDepartment()
        {
            var model = new AbonentsDirectoryModel();
            using (var db = TariscopeSettings.Connection.GetConnection())
            {
                var departments = new Departments(db);
                var nodes = DAL.Nodes.Instance(db).Load();
                var departmentsList = new List<Department>();
                foreach (var node in nodes)
                    departmentsList.AddRange(departments.Load(node.ID, true));

                model.Departments = departmentsList;
                model.CurrentDepartmentId = 0;

                // Each count is a full GetAbonentsForDepartment load, which also runs one details
                // lookup per abonent, so the work grows with departments times abonents.
                if(model.Departments != null && model.Departments.Count > 0)
                {
                    foreach (var department in model.Departments)
                        department.AbonentsCount = GetAbonentsForDepartment(department.ID).Count;
                }


            }
            return model;
        }

        /// <summary>
        /// Loads the departments under the given one, its own abonents, its breadcrumb trail and
        /// the abonent count of each listed department. The ID read back through Details, not the
        /// argument, becomes CurrentDepartmentId.
        /// </summary>
        public AbonentsDirectoryModel GetDepartmentById(int id)
        {
            var model = new AbonentsDirectoryModel();
            using (var db = TariscopeSettings.Connection.GetConnection())
            {
                var departments = new Departments(db);
                var department = departments.Details(id);
                var dbDepartments = departments.Load(department);

                var abonents = new Abonents(db);

                model.Departments = dbDepartments;

                model.Abonents = GetAbonentsForDepartment(id);
                
                model.BreadcrumbsPath = GetBreadcrumbsItems(department.ID);

                // Unlike the root view, a non-null empty list simply skips the loop here.
                if (model.Departments != null)
                {
                    foreach (var dept in model.Departments)
                        dept.AbonentsCount = GetAbonentsForDepartment(dept.ID).Count;
                }

                model.CurrentDepartmentId = department.ID;
            }
            return model;
        }

        /// <summary>
        /// Lower-cases the search text and keeps abonents whose lower-cased FullName contains it or
        /// whose FirstDN contains it as stored. Only abonents, breadcrumbs and the current ID are
        /// filled; Departments is not set.
        /// </summary>
        public AbonentsDirectoryModel Search(int ID, string Search)
        {
            var search = Search.ToLower();
           return new AbonentsDirectoryModel()
            {
                Abonents = GetAbonentsForDepartment(ID).Where(x => x.FullName.ToLower().Contains(search) || x.FirstDN.Contains(search)).ToList(),
                BreadcrumbsPath = GetBreadcrumbsItems(ID),
                CurrentDepartmentId = ID
           };
        }

        /// <summary>
        /// Runs the search-by-department stored procedure and, for every abonent row, a second
        /// stored procedure that reads the department's name. A separate connection db1 carries the
        /// inner command because the first connection still has the abonent reader open.
        /// </summary>
        private List<Abonent> GetAbonentsForDepartment(int departmentId)
        {
            List<Abonent> items = new List<Abonent>();

            using (var db = TariscopeSettings.Connection.GetConnection())
            {
                var cmd = MSSQL.NewCommand(db, "[ab_mc_dns_searchbydepartmentid]", true);
                cmd.Parameters["@departmentid"].Value = departmentId;
                using (var f = cmd.ExecuteReader())
                {
                    using(var db1 = TariscopeSettings.Connection.GetConnection())
                    {
                        while (f.Read())
                        {
                            Abonent item = new Abonent();
                            item.FullName = DataReader.GetString(f, "FullName");
                            item.FirstDN = DataReader.GetString(f, "DN");
                            item.DepartmentID = DataReader.GetInt32(f, "DepartmentID");

                            var cmd1 = MSSQL.NewCommand(db1, "[ab_mc_departmentdetails]", true);
                            cmd1.Parameters["@id"].Value = item.DepartmentID;
                            using (var f1 = cmd1.ExecuteReader())
                            {
                                // If the details procedure returns several rows, the last Name
                                // wins; with no rows DepartmentName stays unset.
                                while (f1.Read())
                                   item.DepartmentName = DataReader.GetString(f1, "Name");

                            }

                            items.Add(item);
                        }
                    }
                   
                }
            }
            return items;
        }

        /// <summary>
        /// Returns the same three abonent fields as GetAbonentsForDepartment, read through the
        /// inline query, without the per-row department name lookup.
        /// </summary>
        public List<Abonent> GetAllAbonentsForDepartment(int departmentId)
        {
            List<Abonent> items = new List<Abonent>();

            using (var connection = TariscopeSettings.Connection.GetConnection())
            {
                var command = MSSQL.NewQuery(connection, SELECT_ALL_ABONENTS_BY_DEPARTMENT_ID, 30);
                command.Parameters.AddWithValue("@departmentId", departmentId);

                using (var reader = command.ExecuteReader())
                using (var db1 = TariscopeSettings.Connection.GetConnection())
                    while (reader.Read())
                    {
                        Abonent item = new Abonent()
                        {
                            FullName = DataReader.GetString(reader, "FullName"),
                            FirstDN = DataReader.GetString(reader, "DN"),
                            DepartmentID = DataReader.GetInt32(reader, "DepartmentID"),
                        };
                        items.Add(item);
                    }
            }

            return items;
        }


        /// <summary>
        /// Builds the trail from the top down. The requested department is added first, then each
        /// ancestor found through ParentID is inserted at the front until a ParentID of 0 is
        /// reached. Finally a Department carrying only the Origin resource name goes to index 0.
        /// For department 7 with parent 3, whose ParentID is 0, the result is Origin, 3, 7.
        /// </summary>
        private List<Department> GetBreadcrumbsItems(int departmentId)
        {
            var bcm = new List<Department>();
            using (var db = TariscopeSettings.Connection.GetConnection())
            {
                var departments = new Departments(db);
                var department = departments.Details(departmentId);
                bcm.Add(department);
                var parentId = department.ParentID;
                while(parentId != 0)
                {
                    var parent = departments.Details(parentId);
                    parentId = parent.ParentID;
                    bcm.Insert(0, parent);
                }
            }
            bcm.Insert(0, new Department() { Name = Resources.Resource.Origin });
            return bcm;
        }

        /// <summary>
        /// Calls the database function CanModifyCallCategory and returns the boolean in the first
        /// column of the first row.
        /// </summary>
        public bool CanModifyCallCategory(int abonentId, string callId)
        {
            using (var connection = TariscopeSettings.Connection.GetConnection())
            {
                var command = MSSQL.NewQuery(connection, "Select dbo.CanModifyCallCategory(@subscriberId, @callId)", 30);
                command.Parameters.AddWithValue("@callId", callId);
                command.Parameters.AddWithValue("@subscriberId", abonentId);
                var e = command.ExecuteReader();
                e.Read();
                return e.GetBoolean(0);
            }
        }
    }
}
