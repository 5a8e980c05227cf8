/*
 * Every style comes from one factory, New, so all four share the Arial 10 font family and middle
 * vertical alignment. They differ only in weight, background, text colour and horizontal
 * alignment. Each call builds a new ExportStyle with its own Font object, so callers never share a
 * style instance.
 */
using System.Drawing;
using QuataRo.Shared.Export;

namespace QuataRo.Tariscope.WebAdministration.Export
{
    /// <summary>
    /// The cell styles that the grid managers hand to the writers: header, regular, bold and
    /// faded rows.
    /// </summary>
    public class ExportStyleWraper
    {
        private const string FontName = "Arial";
        private const float FontSize = 10;

        public ExportStyle GetHeadStyle()
        {
            // Only header cells are centred and shaded light gray.
            return New(FontStyle.Bold, Color.LightGray, Color.Black, CellAlignmentHorizontal.Center);
        }

        public ExportStyle GetRegularStyle()
        {
            return New(FontStyle.Regular, Color.White, Color.Black, CellAlignmentHorizontal.Left);
        }

        public ExportStyle GetBoldStyle()
        {
            return New(FontStyle.Bold, Color.White, Color.Black, CellAlignmentHorizontal.Left);
        }

        /// <summary>
        /// Faded rows keep the regular weight and white background; only the text turns gray.
        /// </summary>
        public ExportStyle GetOpacityStyle()
        {
            return New(FontStyle.Regular, Color.White, Color.Gray, CellAlignmentHorizontal.Left);
        }

        private static ExportStyle New(FontStyle fontStyle, Color back, Color fore, CellAlignmentHorizontal horizontal)
        {
            return new ExportStyle
            {
                Font = new Font(FontName, FontSize, fontStyle),
                BackColor = back,
                ForeColor = fore,
                HorizontalAlignment = horizontal,
                VerticalAlignment = CellAlignmentVertical.Middle
            };
        }
    }
}
