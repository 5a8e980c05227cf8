/*
 * Bundles issues, a lookup from type id to issue type, and the ids of issues that have messages.
 */
using QuataRo.Tariscope.DAL;
using System.Collections.Generic;

namespace QuataRo.Tariscope.WebAdministration.Models
{
    public class IssuesPackageModel
    {
        public List<Issue> Issues { get; set; }
        public Dictionary<int, IssueType> IssueTypesNames { get; set; }
        public List<int> IDsWithMessages { get; set; }
    }
}
