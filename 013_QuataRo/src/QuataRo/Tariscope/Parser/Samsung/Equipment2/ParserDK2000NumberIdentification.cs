/*
 * Single-character codes for line, user and Diler entries in DK 2000 records; Diler is a space.
 */
namespace QuataRo.Tariscope.Parser.Samsung.Equipment2
{
    /// <summary>
    /// Идентификация номера DK 2000
    /// </summary>
    internal class ParserDK2000NumberIdentification
    {

        public const string Line = "C";
        public const string User = "U";
        public const string Diler = " ";

    }
}
