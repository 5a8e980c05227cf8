namespace QuataRo.Tariscope.WebAdministration.Models
{
    /// <summary>
    /// A service offered for a one-time charge: its code, name, rate and cost as shown.
    /// </summary>
    public class TinyServiceModel
    {
        public int ID { get; set; }
        public string Code { get; set; }
        public string Name { get; set; }
        public string Cost { get; set; }
        public string Tarif { get; set; }
    }
}
