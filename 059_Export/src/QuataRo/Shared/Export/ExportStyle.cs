/*
 * Holds the formatting of a cell or table: font, colors and alignments. PdfWriter reads it per
 * cell, treats a Color.Empty BackColor as no override, and maps the alignments to iText constants.
 */
using System.Drawing;

namespace QuataRo.Shared.Export
{
    public class ExportStyle
    {
        #region Public Fields


        #endregion Public Fields

        #region Public Properties

        public Font Font { get; set; }


        public Color BackColor { get; set; }


        public Color ForeColor { get; set; }


        public CellAlignmentHorizontal HorizontalAlignment { get; set; }


        public CellAlignmentVertical VerticalAlignment { get; set; }

        #endregion Public Properties
    }
}
