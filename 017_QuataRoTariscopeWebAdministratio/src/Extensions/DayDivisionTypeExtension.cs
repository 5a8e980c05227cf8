/*
 * Converts a day-division setting into its length in seconds; for example, TwoHours gives 7200.
 */
using QuataRo.Tariscope.WebAdministration.AI.Engine.Enums;

namespace QuataRo.Tariscope.WebAdministration.AI.Engine.Extensions
{
    public static class DayDivisionTypeExtension
    {
        public static int ToSeconds(this DayDivisionType division)
        {
            switch (division)
            {
                case DayDivisionType.ThirtyMinutes:
                    return 30 * 60;

                case DayDivisionType.OneHour:
                    return 1 * 60 * 60;

                case DayDivisionType.TwoHours:
                    return 2 * 60 * 60;

                case DayDivisionType.SixHours:
                    return 6 * 60 * 60;

                case DayDivisionType.TwelveHours:
                    return 12 * 60 * 60;

                case DayDivisionType.FullDay:
                    return 24 * 60 * 60;

                // Any value not listed above falls back to 1800 seconds, the same as
                // ThirtyMinutes, instead of failing.
                default:
                    return 30 * 60;
            }
        }
    }
}
