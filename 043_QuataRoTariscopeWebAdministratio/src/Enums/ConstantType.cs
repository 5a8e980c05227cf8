/*
 * Kinds of constant value, text, number or date, with fixed integer codes.
 */
namespace QuataRo.Tariscope.WebAdministration.Reporting.Enums
{
    public enum ConstantType
    {
        Text = 0,
        Number = 1,
        Date = 2,
    }
}
