/*
 * Comparison kinds with explicit values 0 to 5, used by CallStatisticsPlusConfiguration.Compare.
 */
namespace QuataRo.Tariscope.WebAdministration.Dashboard.Models
{
    public enum CompareType
    {
        Equally = 0, 
        NotEqual = 1, 
        Larger = 2, 
        Less = 3,
        EquallyLarger = 4,
        LargerLess = 5
    }
}
