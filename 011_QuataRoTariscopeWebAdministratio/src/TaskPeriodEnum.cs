/*
 * Task repeat periods numbered by position; EveryMinute and OnServiceStart come after EveryYear.
 */
namespace QuataRo.Tariscope.WebAdministration.Models
{
    public enum TaskPeriodEnum
    {
        Once,
        EveryHour,
        EveryDay,
        EveryWeek,
        EveryMonth,
        EveryYear,
        EveryMinute,
        OnServiceStart
    }
}
