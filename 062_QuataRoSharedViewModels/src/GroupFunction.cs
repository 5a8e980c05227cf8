namespace QuataRo.Shared.ViewModels
{
    public enum GroupFunction
    {
        Default,
        Grouped,
        Avg,
        Count,
        Max,
        Min,
        Sum
    }
}
