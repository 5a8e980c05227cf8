using System;

namespace QuataRo.Tariscope.Parser
{
    /// <summary>
    /// Конфигурация даты
    /// </summary>
    [Serializable]
    public class DateConfiguration
    {
        /// <summary>
        /// Формат даты
        /// </summary>
        public string DateFormat
        {
            get { return _dateFormat; }
            set { _dateFormat = value; }
        }

        /// <summary>
        /// There is no default, so the format stays null until it is set.
        /// </summary>
        private string _dateFormat;
    }
}
