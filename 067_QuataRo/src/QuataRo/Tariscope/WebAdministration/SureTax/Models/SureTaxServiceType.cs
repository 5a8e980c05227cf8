namespace QuataRo.Tariscope.WebAdministration.SureTax.Models
{
    /// <summary>
    /// One tax service code or one exemption code as stored in the database.
    /// </summary>
    public class SureTaxServiceType
    {
        public int ID { get; set; }
        public string Key { get; set; }
        public string Description { get; set; }
    }
}
