/*
 * Vertical cell alignment; Empty means unset, and PdfWriter maps it to -1.
 */
namespace QuataRo.Shared.Export
{
    public enum CellAlignmentVertical
    {
        Empty = 0,
        Top = 1,
        Middle = 2,
        Bottom = 3
    }
}
