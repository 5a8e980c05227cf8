/*
 * Groups routes with named SQL chart sources; the constructor starts both lists empty so callers
 * can add without null checks.
 */
using System.Collections.Generic;

namespace QuataRo.Tariscope.WebAdministration.Models.Chart
{
    public class ChartDataSourceCollectorModel
    {
        public List<DAL.Route> Routes { get; set; }
        public List<ChartDataSourceModel> Sources { get; set; }

        public ChartDataSourceCollectorModel()
        {
            Routes = new List<DAL.Route>();
            Sources = new List<ChartDataSourceModel>();
        }
    }
}
