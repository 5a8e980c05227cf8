/*
 * Serialisable 3CX import settings with defaults. The multi-line parser reads DateFormat for its
 * exact start-time format. The single-line parser reads Fields for its column order. Both use
 * AuthCodePattern to split an auth code off the dialled number and CorrectTimeZone to decide
 * whether parsed times go through ToLocalTime.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace QuataRo.Tariscope.Parser
{
    /// <summary>
    /// Конфигурация TCX
    /// </summary>
    [Serializable]
    public class TCXConfiguration
    {
        public string VoiceRecordingsPath { get; set; } = string.Empty;

        /// <summary>
        /// Exact ParseExact format for the multi-line start time. The default reads twelve digits
        /// as day, month, two-digit year, hours, minutes and seconds.
        /// </summary>
        public string DateFormat { get; set; } = "ddMMyyHHmmss";

        /// <summary>
        /// Order matters, because column i of a single-line record is read as Fields[i]. Entries
        /// must be distinct.
        /// </summary>
        public List<TcxCdrFieldType> Fields { get; set; } = new List<TcxCdrFieldType>();

        /// <summary>
        /// Only its length and a match against the pattern followed by a wildcard are used. An
        /// empty pattern turns the auth code split off.
        /// </summary>
        public string AuthCodePattern { get; set; } = string.Empty;

        public TCXConfiguration()
        {
            Fields.Distinct();
        }

        /// <summary>
        /// Required for fix 3CX timezone
        /// </summary>
        public bool CorrectTimeZone { get; set; } = false;

        public bool DropUnknownAuthCodes { get; set; }

        public string FQDN { get; set; }

        public int Port { get; set; }

        public string Username { get; set; }

        public string Password { get; set; }

        public bool MonitorActiveCalls { get; set; }

        public bool DropBalanceLessThen { get; set; }

        public decimal Balance { get; set; }

        public bool DropCostMoreThen { get; set; }

        public decimal Cost { get; set; }

        public bool DropDurationMoreThen { get; set; }

        public int Duration { get; set; }

        public bool DropNoAccessCode { get; set; }

        public string AccessCodes { get; set; }

        public bool DropDirections { get; set; }

        public string Directions { get; set; }

        public bool AutoCreateAbonents3CX { get; set; }

        public bool SyncAbonentData { get; set; }

        public bool CorrectTransfresDirations { get; set; }

        /// <summary>
        /// Погрешность в совпадении начала разговора между CDR и MA
        /// </summary>
        public int RingTimeDelta { get; set; }

        /// <summary>
        /// Собирать данные по текущим прыжкам
        /// </summary>
        public bool ExportQueryInfo { get; set; }

        /// <summary>
        /// Периодичность дампов текущих прыжков
        /// </summary>
        public int ExportQueryInfoPeriod { get; set; }
    }
}
