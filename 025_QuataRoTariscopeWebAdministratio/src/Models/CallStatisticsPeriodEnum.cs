/*
 * Statistics periods numbered by position, from 0 (LastWeek) to 6 (LastHour); reordering the
 * members changes the numeric values that get stored.
 */
namespace QuataRo.Tariscope.WebAdministration.Dashboard.Models
{
    public enum CallStatisticsPeriodEnum
    {
        LastWeek,
        ThisWeek,
        Yesterday,
        Today,
        LastHours12,
        LastHours6,
        LastHour
    }
}
