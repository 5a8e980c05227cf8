/*
 * Carries a data collection mode and a profile name, both as free text.
 */
namespace QuataRo.Tariscope.WebAdministration.Models
{
    public class DataCollectionModel
    {

        public string Mode { get; set; }
        public string ProfileName { get; set; }
    }
}
