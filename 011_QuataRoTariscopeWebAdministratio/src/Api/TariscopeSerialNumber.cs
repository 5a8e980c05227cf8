namespace QuataRo.Tariscope.WebAdministration.Models.Api
{
    /// <summary>
    /// Single-field wrapper carrying a serial number as a string.
    /// </summary>
    public class TariscopeSerialNumber
    {
        public string serial { get; set; }
    }
}
