/*
 * Lists the aggregate choices; each attribute holds the SQL keyword GetText returns, empty for
 * Default and Grouped.
 */
namespace QuataRo.Shared.ViewModels
{
    public enum GroupFunction
    {
        [GroupFunction("")] Default,
        [GroupFunction("")] Grouped,
        [GroupFunction("AVG")] Avg,
        [GroupFunction("COUNT")] Count,
        [GroupFunction("MAX")] Max,
        [GroupFunction("MIN")] Min,
        [GroupFunction("SUM")] Sum
    }
}
