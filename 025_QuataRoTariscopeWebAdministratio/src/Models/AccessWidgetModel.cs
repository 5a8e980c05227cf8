/*
 * Holds a widget's name, its UID and whether access to it is allowed.
 */
using QuataRo.Tariscope.DAL;

namespace QuataRo.Tariscope.WebAdministration.Dashboard.Models
{
    public class AccessWidgetModel
    {
        public string Name { get; set; }
        public string UID { get; set; }
        public bool Allowed { get; set; }
    }
}
