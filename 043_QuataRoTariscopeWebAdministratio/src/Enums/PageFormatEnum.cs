/*
 * Page sizes A0 through A10, where each value equals the number after the A.
 */
namespace QuataRo.Tariscope.WebAdministration.Reporting.Enums
{
    public enum PageFormatEnum
    {
        A0=0,
        A1=1,
        A2=2,
        A3=3,
        A4=4,
        A5=5,
        A6=6,
        A7=7,
        A8=8,
        A9=9,
        A10=10
    }

}
