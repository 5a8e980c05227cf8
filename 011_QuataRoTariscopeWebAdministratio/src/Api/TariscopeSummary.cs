namespace QuataRo.Tariscope.WebAdministration.Models.Api
{
    /// <summary>
    /// Combines the version, database, release date, serial and edition strings into one object.
    /// </summary>
    public class TariscopeSummary
    {
        public string tariscope_version { get; set; }
        public string tariscope_database { get; set; }
        public string release_date { get; set; }
        public string serial { get; set; }
        public string edition { get; set; }
    }
}
