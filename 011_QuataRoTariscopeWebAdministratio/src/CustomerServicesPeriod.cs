/*
 * Charging periods with explicit codes; Auto (-3) and Unknown (-1) sit below the regular 0 to 6
 * range.
 */
namespace QuataRo.Tariscope.WebAdministration.Models
{
    public enum CustomerServicesPeriod
    {
        Manual = 0,
        EveryDay = 1,
        EveryWeek = 2,
        EveryMonth = 3,
        EveryYear = 4,
        Application = 5,
        Hourly = 6,
        Auto = -3,
        Unknown = -1
    }
}
