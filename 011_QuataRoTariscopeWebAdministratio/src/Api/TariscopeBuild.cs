namespace QuataRo.Tariscope.WebAdministration.Models.Api
{
    /// <summary>
    /// Single-field wrapper carrying a build date as a string.
    /// </summary>
    public class TariscopeBuild
    {
        public string date { get; set; }
    }
}
