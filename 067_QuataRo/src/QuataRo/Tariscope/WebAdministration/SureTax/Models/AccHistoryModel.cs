namespace QuataRo.Tariscope.WebAdministration.SureTax.Models
{
    /// <summary>
    /// One charge row of the account history: ServiceID is the subscriber-service row, ID the
    /// history row itself.
    /// </summary>
    public class AccHistoryModel
    {
        public string ID { get; set; }
        public string AbonentID { get; set; }
        public string ServiceID { get; set; }
        public double Charge { get; set; }
    }
}
