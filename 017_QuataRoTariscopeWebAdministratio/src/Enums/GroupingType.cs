/*
 * Three grouping choices, auto, custom and none, with explicit values zero to two.
 */
namespace QuataRo.Tariscope.WebAdministration.AI.Engine.Enums
{
    public enum GroupingType
    {
        Auto = 0,
        Custom = 1,
        Nothing = 2
    }
}
