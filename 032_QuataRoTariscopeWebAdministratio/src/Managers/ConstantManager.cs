/*
 * Keeps a fixed, process-wide set of named date constants. Each constant pairs a localized
 * description with a lambda that computes its text from the local clock only when asked, so a
 * value reflects the moment of the call rather than startup. GetConstants lists the names and
 * descriptions of one ConstantType, and GetValue evaluates a single constant by name. Number
 * constants yield plain integers such as a year or a day, Date constants yield round-trip "o"
 * strings, and week boundaries depend on the calling thread's culture.
 */
using QuataRo.Tariscope.WebAdministration.Reporting.Enums;
using QuataRo.Tariscope.WebAdministration.Reporting.Models;
using QuataRo.Tariscope.WebAdministration.Reporting.Resources;
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Linq;
using System.Threading;

namespace QuataRo.Tariscope.WebAdministration.Reporting.Managers
{
    public class ConstantManager
    {
        /// <summary>
        /// Shared by all instances; every name below is distinct, which GetConstants relies on
        /// because ToDictionary throws on a repeated key. In January PrevMonthNumber gives 12, and
        /// on 1 March PrevDayNumber gives 28 or 29. Values built with new DateTime have Unspecified
        /// kind, so their "o" text carries no offset, while CurrentDate formats DateTime.Now
        /// directly and so includes fractional seconds and the local offset.
        /// </summary>
        private static ConcurrentBag<ConstantValue> Constants = new ConcurrentBag<ConstantValue> {
            new ConstantValue(() => DateTime.Now.Year.ToString()) { Name = "CurrentYearNumber",  Description = Resource.CurrentYearNumber, Type = ConstantType.Number},
            new ConstantValue(() => DateTime.Now.Month.ToString()) { Name = "CurrentMonthNumber",  Description = Resource.CurrentMonthNumber, Type = ConstantType.Number},
            new ConstantValue(() => DateTime.Now.Day.ToString()) { Name = "CurrentDayNumber",  Description = Resource.CurrentDayNumber, Type = ConstantType.Number},

            new ConstantValue(() => DateTime.Now.AddYears(-1).Year.ToString()) { Name = "PrevYearNumber",  Description = Resource.PrevYearNumber, Type = ConstantType.Number},
            new ConstantValue(() => DateTime.Now.AddMonths(-1).Month.ToString()) { Name = "PrevMonthNumber",  Description = Resource.PrevMonthNumber, Type = ConstantType.Number},
            new ConstantValue(() => DateTime.Now.AddDays(-1).Day.ToString()) { Name = "PrevDayNumber",  Description = Resource.PrevDayNumber, Type = ConstantType.Number},

            new ConstantValue(() => DateTime.Now.ToString("o")) { Name = "CurrentDate",  Description = Resource.CurrentDate, Type = ConstantType.Date},
            new ConstantValue(() => new DateTime(DateTime.Now.Year, 1, 1).ToString("o")) { Name = "CurrentYearBeginDate",  Description = Resource.CurrentYearBeginDate, Type = ConstantType.Date},
            new ConstantValue(() => new DateTime(DateTime.Now.Year, DateTime.Now.Month, 1).ToString("o")) { Name = "CurrentMonthBeginDate",  Description = Resource.CurrentMonthBeginDate, Type = ConstantType.Date},
            new ConstantValue(() => {
                    // Week start follows the current thread's culture, so the same instant can
                    // give different dates for different cultures.
                    System.Globalization.CultureInfo cu = Thread.CurrentThread.CurrentCulture;
                    // Subtracting the enums gives the number of days since the culture's first
                    // weekday, e.g. Wednesday (3) minus Monday (1) is 2.
                    int diff = DateTime.Now.DayOfWeek - cu.DateTimeFormat.FirstDayOfWeek;
                    // Wraps negative results into 0..6: Sunday (0) minus Monday (1) is -1 and
                    // becomes 6, which points back to the previous Monday.
                    if (diff < 0) { diff += 7; }
                    // Date drops the time, so the result is that weekday's midnight.
                    var dt = DateTime.Now.AddDays(-diff).Date;
                    return new DateTime(dt.Year, dt.Month, dt.Day).ToString("o");
                }) { Name = "CurrentWeekBeginDate",  Description = Resource.CurrentWeekBeginDate, Type = ConstantType.Date},
            new ConstantValue(() => new DateTime(DateTime.Now.Year, DateTime.Now.Month, DateTime.Now.Day).ToString("o")) { Name = "CurrentDayBeginDate",  Description = Resource.CurrentDayBeginDate, Type = ConstantType.Date},
            new ConstantValue(() => new DateTime(DateTime.Now.Year, 12, 31, 23, 59, 59).ToString("o")) { Name = "CurrentYearEndDate",  Description = Resource.CurrentYearEndDate, Type = ConstantType.Date},
            new ConstantValue(() => {
                var DtFrom = new DateTime(DateTime.Now.Year, DateTime.Now.Month, 1, 0, 0, 0);
                // Adding one month to the first day and stepping back one day lands on the month's
                // last day, e.g. 1 Feb 2024 becomes 1 Mar 2024 and then 29 Feb 2024, so month
                // lengths and leap years need no table.
                var DtTo = DtFrom.AddMonths(1).AddDays(-1);
                return new DateTime(DtTo.Year, DtTo.Month, DtTo.Day, 23, 59, 59).ToString("o");
               }) { Name = "CurrentMonthEndDate",  Description = Resource.CurrentMonthEndDate, Type = ConstantType.Date},
            new ConstantValue(() => {
                    System.Globalization.CultureInfo cu = Thread.CurrentThread.CurrentCulture;
                    int diff = DateTime.Now.DayOfWeek - cu.DateTimeFormat.FirstDayOfWeek;
                    if (diff < 0) { diff += 7; }
                    var dt = DateTime.Now.AddDays(-diff).Date;
                    // The week ends six days after its start, stamped 23:59:59, so the range
                    // covers seven whole days.
                    var dt2 = dt.AddDays(6);
                    return new DateTime(dt2.Year, dt2.Month, dt2.Day, 23, 59, 59).ToString("o");
                }) { Name = "CurrentWeekEndDate",  Description = Resource.CurrentWeekEndDate, Type = ConstantType.Date},
            new ConstantValue(() => new DateTime(DateTime.Now.Year, DateTime.Now.Month, DateTime.Now.Day, 23, 59, 59).ToString("o")) { Name = "CurrentDayEndDate",  Description = Resource.CurrentDayEndDate, Type = ConstantType.Date},
            new ConstantValue(() => new DateTime(DateTime.Now.AddYears(-1).Year, 1, 1).ToString("o")) { Name = "PrevYearBeginDate",  Description = Resource.PrevYearBeginDate, Type = ConstantType.Date},
            new ConstantValue(() => new DateTime(DateTime.Now.AddMonths(-1).Year, DateTime.Now.AddMonths(-1).Month, 1).ToString("o")) { Name = "PrevMonthBeginDate",  Description = Resource.PrevMonthBeginDate, Type = ConstantType.Date},
            new ConstantValue(() => {
                    System.Globalization.CultureInfo cu = Thread.CurrentThread.CurrentCulture;
                    // Same week-start calculation as for the current week, but anchored seven days
                    // earlier; the weekday is unchanged, so the result is exactly one week before
                    // CurrentWeekBeginDate.
                    int diff = DateTime.Now.AddDays(-7).DayOfWeek - cu.DateTimeFormat.FirstDayOfWeek;
                    if (diff < 0) { diff += 7; }
                    var dt = DateTime.Now.AddDays(-7).AddDays(-diff).Date;
                    return new DateTime(dt.Year, dt.Month, dt.Day).ToString("o");
                }) { Name = "PrevWeekBeginDate",  Description = Resource.PrevWeekBeginDate, Type = ConstantType.Date},
            new ConstantValue(() => new DateTime(DateTime.Now.AddDays(-1).Year, DateTime.Now.AddDays(-1).Month, DateTime.Now.AddDays(-1).Day).ToString("o")) { Name = "PrevDayBeginDate",  Description = Resource.PrevDayBeginDate, Type = ConstantType.Date},
            new ConstantValue(() => new DateTime(DateTime.Now.AddYears(-1).Year, 12, 31, 23, 59, 59).ToString("o")) { Name = "PrevYearEndDate",  Description = Resource.PrevYearEndDate, Type = ConstantType.Date},
            new ConstantValue(() => {
                // Anchoring at the first day of last month lets the same add-a-month, minus-a-day
                // step find that month's last day, including December of the previous year when
                // run in January.
                var DtFrom = new DateTime(DateTime.Now.AddMonths(-1).Year, DateTime.Now.AddMonths(-1).Month, 1, 0, 0, 0);
                var DtTo = DtFrom.AddMonths(1).AddDays(-1);
                return new DateTime(DtTo.Year, DtTo.Month, DtTo.Day, 23, 59, 59).ToString("o");
               }) { Name = "PrevMonthEndDate",  Description = Resource.PrevMonthEndDate, Type = ConstantType.Date},
            new ConstantValue(() => {
                    System.Globalization.CultureInfo cu = Thread.CurrentThread.CurrentCulture;
                    int diff = DateTime.Now.AddDays(-7).DayOfWeek - cu.DateTimeFormat.FirstDayOfWeek;
                    if (diff < 0) { diff += 7; }
                    var dt = DateTime.Now.AddDays(-7).AddDays(-diff).Date;
                    var dt2 = dt.AddDays(6);
                    return new DateTime(dt2.Year, dt2.Month, dt2.Day, 23, 59, 59).ToString("o");
                }) { Name = "PrevWeekEndDate",  Description = Resource.PrevWeekEndDate, Type = ConstantType.Date},
            new ConstantValue(() => new DateTime(DateTime.Now.AddDays(-1).Year, DateTime.Now.AddDays(-1).Month, DateTime.Now.AddDays(-1).Day, 23, 59, 59).ToString("o")) { Name = "PrevDayEndDate",  Description = Resource.PrevDayEndDate, Type = ConstantType.Date}};

        /// <summary>
        /// Returns Name to Description for the requested type, or an empty dictionary when nothing
        /// matches; ConcurrentBag does not keep insertion order, so entry order is not fixed.
        /// </summary>
        public Dictionary<string, string> GetConstants(ConstantType Type)
        {
            return Constants.Where(x => x.Type == Type).ToDictionary(x=>x.Name, y=>y.Description);
        }

        public string GetValue(string Name)
        {
            // Evaluates the constant at call time; an unknown name, or a null result, gives an
            // empty string instead of null.
            return Constants.FirstOrDefault(x => x.Name == Name)?.Value() ?? string.Empty;
        }
    }
}
