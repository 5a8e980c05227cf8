/*
 * Settings for an answering-statistics widget: four target IDs that default to -1, a period that
 * defaults to LastHour, direction filtering and display options.
 */
using QuataRo.Tariscope.WebAdministration.Dashboard.Interfaces;
using QuataRo.Tariscope.WebAdministration.Dashboard.Models;

using QuataRo.Tariscope.Common;

namespace QuataRo.Tariscope.WebAdministration.Dashboard.Configurations
{
    public class AnsweringStatisticsConfiguration : IConfiguration
    {
        public int NodeID { get; set; } = -1;

        public int DeviceID { get; set; } = -1;

        public int DepartmentID { get; set; } = -1;

        public int AbonentID { get; set; } = -1;

        public bool IncludeSubDepartments { get; set; }

        public CallStatisticsPeriodEnum Period { get; set; } = CallStatisticsPeriodEnum.LastHour;

        public bool AllDirections { get; set; } = true;

        public CallDirection Direction { get; set; } = CallDirection.Outgoing;

        public bool ZeroDurationIsNotAnswered { get; set; }

        public bool IsPercentage { get; set; }

        public int Mode { get; set; }

        /// <summary>
        /// IsPercentage starts true and Mode starts at 0, so a new instance reports percentages;
        /// every other member keeps its initializer or its type default.
        /// </summary>
        public AnsweringStatisticsConfiguration()
        {
            this.IsPercentage = true;
            this.Mode = 0;
        }
    }
}
