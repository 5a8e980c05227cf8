/*
 * Resolves the filter expression a scheduled job should use. If the job's FilterName contains no
 * "<", it is treated as a reference to a saved filter and read through TariscopeFilterManager;
 * otherwise the job's own FilterText is returned unchanged. Filters are read with the current UI
 * culture's two-letter language code.
 */
using QuataRo.Tariscope.WebAdministration.Scheduler.Extensions;
using QuataRo.Tariscope.Common;
using System;
using System.Linq;
using System.Threading;
using DAL = QuataRo.Tariscope.DAL;

namespace QuataRo.Tariscope.WebAdministration.Scheduler.Helpers
{
    class FilterManager
    {
        internal static string GetFilterText(DAL.Job task)
        {
            // Ordinal search, so only a literal "<" switches to the stored FilterText.
            if (task.FilterName.IndexOf("<", StringComparison.Ordinal) < 0)
            {
                return GetFilterText(task.FilterName);
            }

            return task.FilterText;
        }

        private static string GetFilterText(string text)
        {
            var filterData = text.Split(':');
            // Three parts mean "flag:view:name", e.g. "True:Abonents:Main" reads the standard
            // filter Main of the Abonents view; any other count treats the whole text as a filter
            // name in the Abonents view.
            if (filterData.Count() == 3)
            {
                var fltName = filterData[2];
                // An empty name part yields an empty filter without reading anything.
                if (fltName == string.Empty)
                {
                    return string.Empty;
                }

                var viewType = filterData[1];
                // Convert.ToBoolean accepts only "True" or "False" in any case and throws
                // FormatException otherwise.
                var isStandart = Convert.ToBoolean(filterData[0]);
                FilterInfo fInfo;
                if (isStandart)
                {
                    fInfo = new StandardFilterInfo { Name = fltName, Path = string.Empty };
                }
                else
                {
                    fInfo = new FilterInfo { Name = fltName, Path = string.Empty };
                }

                var fltMngr = new TariscopeFilterManager(viewType, Thread.CurrentThread.CurrentUICulture.TwoLetterISOLanguageName);
                return fltMngr.Read(fInfo).Filter.Filter;
            }
            else
            {
                var fInfo = new FilterInfo { Name = text, Path = string.Empty };
                var fltMngr = new TariscopeFilterManager(TariscopeViewType.Abonents.ToString(), Thread.CurrentThread.CurrentUICulture.TwoLetterISOLanguageName);
                return fltMngr.Read(fInfo).Filter.Filter;
            }
        }
    }
}
