/*
 * Helpers that snap a DateTime to the first or last second of its month, format it as a string,
 * and test its weekday against a given set.
 */
using System;
using System.Linq;

namespace QuataRo.Tariscope.WebAdministration.AI.Engine.Extensions
{
    public static class DateTimeExtension
    {
        public static string DateTimeISOFormat = "yyyyMMdd HH:mm:ss";

        public static DateTime FirstDay(this DateTime dt)
        {
            return new DateTime(dt.Year, dt.Month, 1, 0, 0, 0);
        }

        public static DateTime LastDay(this DateTime dt)
        {
            // Goes to the 1st of the next month and steps back one day, so any February day in a
            // leap year yields the 29th at 23:59:59.
            DateTime dt1 = dt.FirstDay();
            dt1 = dt1.AddMonths(1);
            dt = dt1.AddDays(-1);
            return new DateTime(dt.Year, dt.Month, dt.Day, 23, 59, 59);
        }

        public static string ToISOString(this DateTime dt)
        {
            return dt.ToString(DateTimeISOFormat);
        }

        public static bool IsDayOff(this DateTime dt, params DayOfWeek[] DayOffs)
        {
            // When no weekdays are passed, no day counts as a day off.
            return DayOffs.Length == 0 ? false : DayOffs.Contains(dt.DayOfWeek);
        }
    }
}
