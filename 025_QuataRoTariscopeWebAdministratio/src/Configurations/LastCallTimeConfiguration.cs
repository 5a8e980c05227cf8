/*
 * Target filter for the last-call-time query; the ToSQL extension uses only IDs above zero, so the
 * -1 defaults apply no filter.
 */
using QuataRo.Tariscope.WebAdministration.Dashboard.Interfaces;

namespace QuataRo.Tariscope.WebAdministration.Dashboard.Configurations
{
    public class LastCallTimeConfiguration : IConfiguration
    {
        public int NodeID { get; set; } = -1;

        public int DeviceID { get; set; } = -1;

        public int DepartmentID { get; set; } = -1;

        public int AbonentID { get; set; } = -1;

        public bool IncludeSubDepartments { get; set; }
    }
}
