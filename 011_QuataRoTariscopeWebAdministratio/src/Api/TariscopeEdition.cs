namespace QuataRo.Tariscope.WebAdministration.Models.Api
{
    /// <summary>
    /// Single-field wrapper carrying the edition name as a string.
    /// </summary>
    public class TariscopeEdition
    {
        public string edition { get; set; }
    }
}
