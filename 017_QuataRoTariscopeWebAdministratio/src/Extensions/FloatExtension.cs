/*
 * Float helpers for CSV text and for scaling values down by a thousand.
 */
using System.Globalization;

namespace QuataRo.Tariscope.WebAdministration.AI.Engine.Extensions
{
    public static class FloatExtension
    {
        public static string ToInvariantString(this float f)
        {
            // Always writes four decimals with a dot separator regardless of the current culture;
            // for example, 1.5 becomes "1.5000".
            return f.ToString("F4", CultureInfo.InvariantCulture);
        }

        public static float ToThousandth(this float f)
        {
            // Divides by 1000; for example, 3600 seconds becomes 3.6.
            return f == 0 ? f : f / 1000;
        }
    }
}
