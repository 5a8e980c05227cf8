/*
 * Top-level node in the department tree, holding its root departments.
 */
using System.Collections.Generic;

namespace QuataRo.Tariscope.WebAdministration.LDAP.Models
{
    public class NodeLowModel
    {
        public string Name { get; set; }

        public List<DepartmentLowModel> Children { get; set; }
    }
}
