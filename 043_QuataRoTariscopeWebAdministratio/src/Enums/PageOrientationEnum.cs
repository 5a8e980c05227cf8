/*
 * Page orientation codes, with landscape as zero and portrait as one.
 */
namespace QuataRo.Tariscope.WebAdministration.Reporting.Enums
{
    public enum PageOrientationEnum
    {
        Landscape=0,
        Portrait=1
    }
}
