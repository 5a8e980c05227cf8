/*
 * Chart time granularities with explicit values, rising from Minute at 0 to Year at 5.
 */
namespace QuataRo.Tariscope.WebAdministration.Models.Chart
{
    public enum ChartPeriodEnum
    {
        Minute = 0,
        Hour = 1,
        Day = 2,
        Week = 3,
        Month = 4,
        Year = 5
    }
}
