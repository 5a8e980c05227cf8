/*
 * Node of a department tree, holding its subscribers and child departments, with both lists
 * starting empty.
 */
using System.Collections.Generic;
using System.Linq;
using QuataRo.Tariscope.DAL;

namespace QuataRo.Tariscope.WebAdministration.Models.Nodes
{
    public class SubscribersTreeTableModel
    {
        public int DepartmentID { get; set; }
        public string DepartmentName { get; set; }
        public int ParentID { get; set; }
        public List<SubscribersTreeTableModel> Departments { get; set; }
        public List<Abonent> Abonents { get; set; }

        public SubscribersTreeTableModel()
        {
            Departments = new List<SubscribersTreeTableModel>();
            Abonents = new List<Abonent>();
        }

        /// <summary>
        /// Recursive total: 2 own abonents and children holding 3 and 1 give 6; a cycle in
        /// Departments would recurse until the stack overflows.
        /// </summary>
        public int Count => Abonents.Count + Departments.Sum(x => x.Count);
    }
}
