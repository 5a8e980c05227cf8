namespace QuataRo.Tariscope.WebAdministration.Models.Api
{
    /// <summary>
    /// Single-field wrapper carrying a version as a string.
    /// </summary>
    public class TariscopeVersion
    {
        public string version { get; set; }
    }
}
