/*
 * Sort order per field; the member name is written verbatim into ORDER BY.
 */
namespace QuataRo.Shared.ViewModels
{
    public enum SortDirection
    {
        Asc,
        Desc
    }
}
