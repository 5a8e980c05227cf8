/*
 * Single-letter codes for DK 2000 call record features, held as string constants named after the
 * feature each one marks.
 */
namespace QuataRo.Tariscope.Parser.Samsung.Equipment2
{
    /// <summary>
    /// Функции DK 2000
    /// </summary>
    internal class ParserDK2000Features
    {

        public const string OnHold = "H";
        public const string RendezvousConference = "R";
        public const string ManagedConference = "C";
        public const string Transfer = "T";
        public const string OffHold = "O";
        public const string InitialSetUpOf = "I";
        public const string UseOf = "P";
        public const string FailureOf = "F";
        public const string UsingAVirtual = "V";
        public const string LineIsFirstSeized = "S";
        public const string WhenLineIsPlaced = "E";

    }
}
