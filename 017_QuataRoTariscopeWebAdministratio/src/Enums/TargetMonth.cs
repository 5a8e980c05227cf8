/*
 * Chooses the current or the previous month, numbered zero and one.
 */
namespace QuataRo.Tariscope.WebAdministration.AI.Engine.Enums
{
    public enum TargetMonth
    {
        Current,
        Previous
    }
}
