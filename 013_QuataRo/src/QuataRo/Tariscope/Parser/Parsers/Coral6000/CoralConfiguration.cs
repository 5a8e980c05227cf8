/*
 * Settings for reading Coral 6000 rows: the ordered list of fields each row contains, and whether
 * each row starts with a serial number that must be skipped.
 */
using System.Collections.Generic;

namespace QuataRo.Tariscope.Parser.Parsers.Coral6000
{
    /// <summary>
    /// Конфигурация АТС Coral 6000.
    /// </summary>
    public class CoralConfiguration
    {
        /// <summary>
        /// Default field order as a JSON array of names; each PLACEHOLDER entry marks a column that
        /// ParserCoral6000 skips.
        /// </summary>
        public static readonly string DefaultFieldsJSON = @"[""TK"", ""ST"", ""TIME"", ""ELAP"", ""DATE"", ""DIAL"", ""IN"", ""TKG"", ""TRUNK1"", ""TRUNK2"", ""PLACEHOLDER"", ""CPN"", ""PLACEHOLDER""]";

        // список кодов онлайн-полей
        public List<CoralFieldType> OnlineParms { get; set; }

        public bool SerialNumberEnabled { get; set; }

        public CoralConfiguration()
        {
            OnlineParms = new();
        }
    }
}
