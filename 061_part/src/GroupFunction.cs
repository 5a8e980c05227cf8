/// <summary>
/// Aggregate functions tagged with SQL keywords; Default and Grouped map to empty text.
/// </summary>
public enum GroupFunction
{
    [GroupFunction("")] Default,
    [GroupFunction("")] Grouped,
    [GroupFunction("AVG")] Avg,
    [GroupFunction("COUNT")] Count,
    [GroupFunction("MAX")] Max,
    [GroupFunction("MIN")] Min,
    [GroupFunction("SUM")] Sum
};
