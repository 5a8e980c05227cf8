/*
 * Get yields a string; Set takes a string and returns an ISourceSettings.
 */
namespace QuataRo.Tariscope.WebAdministration.Models.CallExport
{
    public interface ISourceSettings
    {
        string Get();
        ISourceSettings Set(string Model);
    }
}
