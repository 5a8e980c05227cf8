/*
 * Describes a chart period's start and its point counts.
 */
using System;

namespace QuataRo.Tariscope.WebAdministration.Models.Chart
{
    public class ChartPeriodSettingsModel
    {
        public DateTime Begin { get; set; }
        public int TotalPoints { get; set; }

        public int PointsInPeriod { get; set; }

        public ChartPeriodEnum Period { get; set; }
        /// <summary>
        /// Integer division: 65 total points with 10 per period gives 6; zero PointsInPeriod
        /// throws.
        /// </summary>
        public int Views
        {
            get
            {
                return TotalPoints / PointsInPeriod;
            }
        }
    }
}
