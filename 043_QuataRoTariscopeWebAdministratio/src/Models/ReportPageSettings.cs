/*
 * Holds the page size, orientation and margins for a report run and turns them into millimetre
 * dimensions. The settings come either from the field initialisers or from a pipe-separated record
 * of six fields: orientation, format, then the left, right, top and bottom margins. Width and
 * Height look up the portrait size of the A format in millimetres and swap the two when
 * IsLandscape is set. MmToInch converts these millimetre values to inches rounded to three
 * decimals.
 */
using Newtonsoft.Json;
using QuataRo.Tariscope.WebAdministration.Reporting.Enums;
using System;
using System.Globalization;

namespace QuataRo.Tariscope.WebAdministration.Reporting.Models
{
    /// <summary>
    /// Impostazioni di pagina
    /// </summary>
    public class ReportPageSettings
    {
        /// <summary>
        /// Inches per millimetre, the reciprocal of 25.4.
        /// </summary>
        private const double INCHES_IN_MM = 0.0393700787;

        /// <summary>
        /// Formato della pagina
        /// </summary>
        public PageFormatEnum PageFormat;

        /// <summary>
        /// Orientamento della pagina
        /// </summary>
        public bool IsLandscape = false;

        /// <summary>
        /// Margine sinistro
        /// </summary>
        public double MarginLeft = 0;

        /// <summary>
        /// Margine destro
        /// </summary>
        public double MarginRight = 0;

        /// <summary>
        /// Margine superiore
        /// </summary>
        public double MarginTop = 0;

        /// <summary>
        /// Margine inferiore
        /// </summary>
        public double MarginBottom = 0;

        /// <summary>
        /// Excluded from JSON because it is derived from PageFormat and IsLandscape; for example,
        /// A4 landscape gives 297 here and 210 for Height.
        /// </summary>
        [JsonIgnore]
        public double Width
        {
            get
            {
                if (IsLandscape)
                {
                    return GetHeightMM();
                }
                return GetWidthMM();
            }
        }

        [JsonIgnore]
        public double Height
        {
            get
            {
                if (IsLandscape)
                {
                    return GetWidthMM();
                }
                return GetHeightMM();
            }
        }

        public ReportPageSettings() { }
        /// <summary>
        /// For example, "1|3|10|10|15|15" gives landscape A3 with left and right margins of 10 and
        /// top and bottom margins of 15. A null, blank or wrongly sized record keeps the defaults:
        /// portrait, format A0 (the enum's zero value) and zero margins.
        /// </summary>
        public ReportPageSettings(string TasksRecord)
        {
            if (!string.IsNullOrWhiteSpace(TasksRecord))
            {
                // Empty entries are dropped, so a record such as "1||3|..." yields fewer pieces
                // and fails the count check below.
                var parameters = TasksRecord.Split('|', StringSplitOptions.RemoveEmptyEntries);
                if (parameters.Length == 6)
                {
                    // Commas become dots so that a decimal comma parses under the invariant
                    // culture, and "1,5" reads as 1.5; on failure TryParse writes 0 into the
                    // margin.
                    double.TryParse(parameters[2].Replace(',', '.'), NumberStyles.Float, CultureInfo.InvariantCulture, out MarginLeft);
                    double.TryParse(parameters[3].Replace(',', '.'), NumberStyles.Float, CultureInfo.InvariantCulture, out MarginRight);
                    double.TryParse(parameters[4].Replace(',', '.'), NumberStyles.Float, CultureInfo.InvariantCulture, out MarginTop);
                    double.TryParse(parameters[5].Replace(',', '.'), NumberStyles.Float, CultureInfo.InvariantCulture, out MarginBottom);
                    // Unparsable text falls back to 4, which is A4; a number outside 0 to 10 is
                    // cast without a check and lands in the default branch of the size lookups.
                    PageFormat = (PageFormatEnum)(int.TryParse(parameters[1], out int output1) ? output1 : 4);
                    // Only the value 1 means landscape; anything else, including unparsable text,
                    // gives portrait.
                    int orient = int.TryParse(parameters[0], out int output0) ? output0 : 0;
                    IsLandscape = orient == 1;
                }
            }
        }

        /// <summary>
        /// Long side of the page in millimetres, in portrait terms.
        /// </summary>
        private double GetHeightMM()
        {
            switch (PageFormat)
            {
                case PageFormatEnum.A0:
                    return 1189;

                case PageFormatEnum.A1:
                    return 841;

                case PageFormatEnum.A2:
                    return 594;

                case PageFormatEnum.A3:
                    return 420;

                case PageFormatEnum.A5:
                    return 210;

                case PageFormatEnum.A6:
                    return 148;

                case PageFormatEnum.A7:
                    return 105;

                case PageFormatEnum.A8:
                    return 74;

                case PageFormatEnum.A9:
                    return 52;

                case PageFormatEnum.A10:
                    return 37;

                // A4 and any unlisted value give 297 mm.
                default:
                    return 297;
            }
        }

        /// <summary>
        /// Short side in millimetres; each size's width equals the height of the next smaller size.
        /// </summary>
        private double GetWidthMM()
        {
            switch (PageFormat)
            {
                case PageFormatEnum.A0:
                    return 841;

                case PageFormatEnum.A1:
                    return 594;

                case PageFormatEnum.A2:
                    return 420;

                case PageFormatEnum.A3:
                    return 297;

                case PageFormatEnum.A5:
                    return 148;

                case PageFormatEnum.A6:
                    return 105;

                case PageFormatEnum.A7:
                    return 74;

                case PageFormatEnum.A8:
                    return 52;

                case PageFormatEnum.A9:
                    return 37;

                case PageFormatEnum.A10:
                    return 26;

                // A4 and any unlisted value give 210 mm.
                default:
                    return 210;
            }
        }

        /// <summary>
        /// Rounds to three decimals, so 210 mm gives 8.268 in and 297 mm gives 11.693 in.
        /// </summary>
        public static double MmToInch(double mm)
        {
            return Math.Round(mm * INCHES_IN_MM, 3);
        }
    }
}
