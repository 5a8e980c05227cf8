/*
 * Carries chart request settings, with the view names arriving joined in one string.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace QuataRo.Tariscope.WebAdministration.Models.Chart
{
    public class ChartSettingsModel
    {
        public string RoutesIDs { get; set; }
        public string Views { get; set; }
        public ChartPeriodEnum Period { get; set; }
        public DateTime Begin { get; set; }

        /// <summary>
        /// A null Views throws; an empty string yields one empty name.
        /// </summary>
        public List<string> GetViews => Views.Split('‣').ToList();
    }
}
