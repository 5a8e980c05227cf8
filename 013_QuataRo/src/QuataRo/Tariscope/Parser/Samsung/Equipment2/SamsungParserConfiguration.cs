using System;

namespace QuataRo.Tariscope.Parser.Samsung.Equipment2
{
    /// <summary>
    /// Конфигурация парсера второй версии для DK 2000
    /// </summary>
    [Serializable]
    public class SamsungParserConfiguration
    {

        /// <summary>
        /// Шаблон для транков
        /// </summary>
        public string TrunksPattern
        {
            get { return _trunksPattern; }
            set { _trunksPattern = value; }
        }
        /// <summary>
        /// Default trunk pattern; a trailing asterisk acts as a wildcard, so any trunk number that
        /// starts with 7 matches.
        /// </summary>
        private string _trunksPattern = "7*";

    }
}
