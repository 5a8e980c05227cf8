/*
 * Holds a user's views split into named groups and ungrouped ones.
 */
using System.Linq;

namespace QuataRo.Tariscope.WebAdministration.TariscopeViews.Models
{
    public class UserViewsCollectionModel
    {
        public Dictionary<string, List<ViewModel>> Groups { get; set; }
        public List<ViewModel> WithoutGroups { get; set; }
        /// <summary>
        /// Count adds the ungrouped views to every group's list size, so a view listed twice counts
        /// twice.
        /// </summary>
        public int Count => WithoutGroups.Count + Groups.Sum(x => x.Value.Count);

        public UserViewsCollectionModel()
        {
            Groups = new();
            WithoutGroups = new();
        }
    }
}
