/*
 * Two output formats, json and xml, with lowercase member names.
 */
namespace QuataRo.Tariscope.WebAdministration.Models.Api
{
    public enum OutputType
    {
        json,
        xml
    }
}
