/*
 * Pairs a view with when it was last opened; UpdateDate stamps the local time, and equality
 * compares only the views.
 */
namespace QuataRo.Tariscope.WebAdministration.TariscopeViews.Models
{
    public class ViewsLastModel: IEquatable<ViewsLastModel>
    {
        public ViewModel View { get; set; }
        public DateTime LastOpened { get; set; }

        public void UpdateDate() => LastOpened = DateTime.Now;

        public bool Equals(ViewsLastModel other) => View.Equals(other.View);
    }
}
