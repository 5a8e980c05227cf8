/*
 * Holds the prefixes and switches that decide how MigrateCodesEngine.ConvertCode rewrites a code.
 * The engine sets all four Format flags to true before it converts PBX country codes.
 */
namespace TSWebAdmin.MainApp.Core
{
    //----------------------------------------------------------------------------------------
    // Класс настроек конвертера кодов.
    //----------------------------------------------------------------------------------------
    public class MigrateCodesSettings
    {
        public string LongdistanceCode { get; set; }
        public string InternationalCode { get; set; }
        public string CountryCode { get; set; }
        public string RegionCode { get; set; }
        /// <summary>
        /// Strips a leading '+'.
        /// </summary>
        public bool FormatPlus { get; set; }
        /// <summary>
        /// Returns unchanged any code that starts with neither the international prefix nor the
        /// long-distance plus international prefix.
        /// </summary>
        public bool FormatNoPlus { get; set; }
        public bool FormatLongAndInternationalCode { get; set; }
        public bool FormatInternationalCode { get; set; }
    }
}
