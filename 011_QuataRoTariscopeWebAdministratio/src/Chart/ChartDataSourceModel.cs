/*
 * Pairs a chart data source name with its SQL text.
 */
namespace QuataRo.Tariscope.WebAdministration.Models.Chart
{
    public class ChartDataSourceModel
    {
        public string Name { get; set; }
        public string SQL { get; set; }
    }
}
