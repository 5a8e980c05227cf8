/*
 * Horizontal cell alignment; Empty means unset, and PdfWriter maps it to -1.
 */
namespace QuataRo.Shared.Export
{
    public enum CellAlignmentHorizontal
    {
        Empty = 0,
        Left = 1,
        Center = 2,
        Right = 3
    }
}
