/*
 * Flattens the current user's views into one list: ungrouped views first, then each group's views
 * in the order the Groups collection enumerates.
 */
using System.Collections.Generic;
using QuataRo.Tariscope.WebAdministration.TariscopeViews.Models;

namespace QuataRo.Tariscope.WebAdministration.TariscopeViews.Helpers
{
    public static class ViewsCollectorExtensions
    {
        public static List<ViewModel> GetAllYours(this ViewsCollector vc)
        {
            var models = new List<ViewModel>();
            models.AddRange(vc.YourViews.WithoutGroups);

            foreach (var group in vc.YourViews.Groups)
                models.AddRange(group.Value);

            return models;
        }
    }
}
