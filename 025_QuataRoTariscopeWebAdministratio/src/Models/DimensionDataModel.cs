/*
 * Describes one dashboard widget's layout entry: its id, uid and title, the removable and
 * draggable flags, and a separate DimensionModel position and size for each of the xs, sm, md and
 * lg sizes.
 */
using QuataRo.Tariscope.DAL;

namespace QuataRo.Tariscope.WebAdministration.Dashboard.Models
{
    public class DimensionDataModel
    {
        public int id { get; set; }
        public string uid { get; set; }
        public string title { get; set; }
        public bool removable { get; set; }
        public bool draggable { get; set; }
        public DimensionModel xs { get; set; }
        public DimensionModel sm { get; set; }
        public DimensionModel md { get; set; }
        public DimensionModel lg { get; set; }
    }
}
