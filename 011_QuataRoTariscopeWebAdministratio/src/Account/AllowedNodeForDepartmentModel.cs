/*
 * Groups a node with the department trees allowed under it; the constructor creates the list
 * empty, so it is not null after construction.
 */
using System.Collections.Generic;

namespace QuataRo.Tariscope.WebAdministration.Models.Account
{
    public class AllowedNodeForDepartmentModel
    {
        public int ID { get; set; }
        public string NodeName { get; set; }
        public List<AllowedDepartmentModel> AllowedDepratments { get; set; }
        public AllowedNodeForDepartmentModel()
        {
            AllowedDepratments = new List<AllowedDepartmentModel>();
        }
    }
}
