/*
 * Serial stop-bit counts, with None at 0 and OnePointFive last at 3.
 */
namespace QuataRo.Tariscope.WebAdministration.Models.CallExport
{
    public enum StopBitsEnum
    {
        None,
        One,
        Two,
        OnePointFive
    }
}
