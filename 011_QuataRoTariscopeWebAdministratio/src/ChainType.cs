/*
 * Five chain modes, numbered 0 to 4 in declaration order.
 */
namespace QuataRo.Tariscope.WebAdministration.Models
{
    public enum ChainType
    {
        Independent,
        Dependent,
        IndependentFeedback,
        DependentFeedback,
        Together
    }
}
