/*
 * Recursive department entry with an allow flag; nesting children of the same type forms a tree of
 * departments.
 */
using System.Collections.Generic;

namespace QuataRo.Tariscope.WebAdministration.Models.Account
{
    public class AllowedDepartmentModel
    {
        public int ID { get; set; }
        public int NodeID { get; set; }
        public string Name { get; set; }
        public bool IsAllowed { get; set; }
        public List<AllowedDepartmentModel> Children { get; set; }

        public AllowedDepartmentModel()
        {
            // Children starts empty rather than null, so callers can add to it or iterate it
            // without a null check.
            Children = new List<AllowedDepartmentModel>();
        }
    }
}
