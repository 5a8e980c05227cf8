/*
 * Builds the full path of the CDR file that an observer profile writes to. The path is the
 * configured CDR folder, or the common Tariscope folder when CdrPath is null, joined with the
 * profile name, a time suffix chosen by NewFilePeriod, and the .cdr extension.
 */
#nullable disable
using QuataRo.Tariscope.Common;

namespace QuataRo.Tariscope.WebAdministration.Managers
{
    public class ObserverLastCdrManager
    {
        public string GetLastCDRPath(string ProfileName, ObserverConfiguration config)
        {
            string path = config.CdrPath ?? TariscopeCommonPath.GetTariscopeCommonFolder();

            // Per-import and fixed-size-chunk periods, and any unlisted value, add no suffix, so
            // profile P maps to P.cdr. The weekly suffix is the four-digit year followed by the
            // week number padded to two digits, with weeks counted from Monday, so week 5 ends in
            // 05.
            string strDateTime = config.NewFilePeriod switch
            {
                AutoCreatePeriod.EveryImport => "",
                AutoCreatePeriod.FixedSizeChunk => "",
                AutoCreatePeriod.EveryDay => System.DateTime.Now.ToString("yyyyMMdd"),
                AutoCreatePeriod.EveryWeek => System.DateTime.Now.ToString("yyyy") + System.Globalization.DateTimeFormatInfo.CurrentInfo.Calendar.GetWeekOfYear(System.DateTime.Now, System.Globalization.CalendarWeekRule.FirstDay, System.DayOfWeek.Monday).ToString("00"),
                AutoCreatePeriod.EveryMonth => System.DateTime.Now.ToString("yyyyMM"),
                AutoCreatePeriod.EveryYear => System.DateTime.Now.ToString("yyyy"),
                _ => "",
            };

            return System.IO.Path.Combine(path, string.Format("{0}{1}.cdr", ProfileName, strDateTime));
        }
    }
}
