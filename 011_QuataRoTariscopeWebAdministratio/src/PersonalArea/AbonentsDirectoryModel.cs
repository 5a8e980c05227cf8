/*
 * Page model for browsing subscribers by department: the current department ID, the breadcrumb
 * trail of departments, and the subscriber and department lists shown.
 */
using System.Collections.Generic;
using QuataRo.Tariscope.DAL;

namespace QuataRo.Tariscope.WebAdministration.Models.PersonalArea
{
    public class AbonentsDirectoryModel
    {
        public int CurrentDepartmentId { get; set; }

        public List<Department> BreadcrumbsPath { get; set; }

        public List<QuataRo.Tariscope.DAL.Abonent> Abonents { get; set; }

        public List<Department> Departments { get; set; }

        /// <summary>
        /// All three lists start empty.
        /// </summary>
        public AbonentsDirectoryModel()
        {
            BreadcrumbsPath = new List<Department>();
            Abonents = new List<QuataRo.Tariscope.DAL.Abonent>();
            Departments = new List<Department>();
        }
    }
}
