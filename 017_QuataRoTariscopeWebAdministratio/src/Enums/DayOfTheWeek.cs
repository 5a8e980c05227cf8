/*
 * Weekdays numbered from Monday as zero to Sunday as six, unlike System.DayOfWeek.
 */
namespace QuataRo.Tariscope.WebAdministration.AI.Engine.Enums
{
    public enum DayOfTheWeek
    {
        Monday = 0,
        Tuesday = 1,
        Wednesday = 2,
        Thursday = 3,
        Friday = 4,
        Saturday = 5,
        Sunday = 6
    }
}
