/*
 * Holds the observer settings for one equipment ID: data source type and configuration, CDR path,
 * new-file period, log level and a remote flag.
 */
namespace QuataRo.Tariscope.WebAdministration.Models
{
    public class ObserverConfigModel
    {
        public int EquipmentId { get; set; }
        public string DataSourceConfiguration { get; set; }
        public string DataSourceType { get; set; }
        public string CdrPath { get; set; }
        public int NewFilePeriod { get; set; }
        public int LogLevel { get; set; }
        public bool IsRemote { get; set; }
    }
}
