/*
 * Department tree node: an ID and name plus nested sub-departments, built by GetDepartments.
 */
using System.Collections.Generic;

namespace QuataRo.Tariscope.WebAdministration.LDAP.Models
{
    public class DepartmentLowModel
    {
        public int ID { get; set; }
        public string Name { get; set; }
        public List<DepartmentLowModel> Children { get; set; }
    }
}
