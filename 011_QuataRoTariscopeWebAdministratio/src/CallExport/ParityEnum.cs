/*
 * Serial parity modes, numbered from None at 0 to Space at 4.
 */
namespace QuataRo.Tariscope.WebAdministration.Models.CallExport
{
    public enum ParityEnum
    {
        None,
        Odd,
        Even,
        Mark,
        Space
    }
}
