using QuataRo.Fraud.Models.Enums;
using System;

namespace QuataRo.Fraud.Models
{
    public class FraudProfile
    {
        public string ConnectionString { get; set; }

        public string EmailAdresses { get; set; }
        public string EmailBody { get; set; }
        public string EmailSubject { get; set; }
        public bool SendEmail { get; set; }
        public bool EnabledFirstLine { get; set; }
        public bool EnabledSecondLine { get; set; }
        public bool EnabledGlobalEye { get; set; }

        /// <summary>
        /// Профиль используемого провайдера БД
        /// </summary>
        public SourceType Source { get; set; }

        /// <summary>
        /// Профиль используемого сервера БД
        /// </summary>
        public ServerType Server { get; set; }

        /// <summary>
        /// Количество месяцев в прошлом для просмотра событий в журнале
        /// </summary>
        public int PrevPeriodMonths { get; set; }

        /// <summary>
        /// Уровень детализации событий в журнале
        /// </summary>
        public int LogLevel { get; set; }

        /// <summary>
        /// С какого времени начинается рабочий день. Используется при анализе
        /// вторым алгоритмом
        /// </summary>
        public int WorktimeFrom { get; set; }

        /// <summary>
        /// До какого времени заканчивается рабочий день. Используется при анализе
        /// вторым алгоритмом
        /// </summary>
        public int WorktimeTo { get; set; }

        public DateTime NextMaintenance { get; set; }

        /// <summary>
        /// Количество телефонных номеров, которые хранятся в памяти для 
        /// дальнейшего анализа. Параметр имеет смысл при использовании второго
        /// алгоритма анализа
        /// </summary>
        public int CachedAbonents { get; set; }

        /// <summary>
        /// TCP-порт клиентской программы
        /// </summary>
        public int TCPPort { get; set; }

        /// <summary>
        /// Период, за который производится анализ. Используется при проверке 
        /// вторым алгоритмом
        /// </summary>
        public AnalyzationPeriod Period { get; set; }

        public NoAbonentAction NoAbonentAction { get; set; }

        /// <summary>
        /// Дополнительные коды для поиска аномалий
        /// </summary>
        public string AdditionalCodes { get; set; }

        public FraudProfile()
        {
            // Changing the port requires the client program to listen on the same value.
            TCPPort = 34523;

            // Hours of the day: 8 and 16 mean a workday from 08 to 16.
            WorktimeFrom = 8;
            WorktimeTo = 16;
            LogLevel = 4;
            PrevPeriodMonths = 6;

            Period = AnalyzationPeriod.Month;
            NoAbonentAction = NoAbonentAction.Alert;

            // A date long past, so the first maintenance check finds it already due.
            NextMaintenance = new DateTime(2000, 1, 1);
            CachedAbonents = 1024;

            // Placeholder body; the "{body}" token is kept verbatim when no text is configured.
            EmailBody = "{body}";
            SendEmail = false;
            // Only the first algorithm is on by default; second-line and GlobalEye checks must be
            // enabled explicitly.
            EnabledFirstLine = true;
            EnabledGlobalEye = false;
            EnabledSecondLine = false;
        }

        /// <summary>
        /// Returns a new object each call, so later edits to the profile do not alter settings
        /// already handed out.
        /// </summary>
        public ConnectionSettings GetConnectionSettings()
        {
            return new ConnectionSettings()
            {
                ConnectionString = ConnectionString,
                Server = Server,
                Source = Source
            };
        }
        public string[] GetAdditionalCodes()
        {
            // A null AdditionalCodes yields an empty array. Empty entries are dropped, so "7,,8,"
            // gives two codes; spaces are not trimmed, so "7, 8" keeps " 8".
            return (AdditionalCodes ?? "").Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries);
        }
    }
}
