/*
 * Collects views in five buckets for display: recent, standard, shared, the user's own grouped
 * views, and other users' views keyed by a string.
 */
namespace QuataRo.Tariscope.WebAdministration.TariscopeViews.Models
{
    public class ViewsCollector
    {
        public List<ViewModel> LastViews { get; set; }
        public List<ViewModel> StandartViews { get; set; }
        public List<ViewModel> SharedViews { get; set; }
        public UserViewsCollectionModel YourViews { get; set; }
        public Dictionary<string, UserViewsCollectionModel> OtherViews { get; set; }
    }
}
