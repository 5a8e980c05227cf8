/*
 * Turns Coral 6000 text rows into CallItem records and passes them to DatabaseWriter. Each row is
 * split on spaces, and its tokens are matched to field codes in the order given by
 * Configuration.OnlineParms. Duration, date, direction, originator and terminator are then filled
 * in from those fields. ParseRow holds one row, with its fields and call, until the next row
 * arrives; two rows that match as crossed legs of one call are saved together, otherwise the held
 * call is saved and the new row is held. ParseBlock saves any held call once the buffer has no
 * leftover text, and OnEquipmentChanged must load Configuration before any row is parsed.
 */
using System;
using System.Collections.Generic;
using System.Data.Common;
using System.Globalization;
using System.Linq;
using Microsoft.Data.SqlClient;

using QuataRo.Tariscope.Common;

namespace QuataRo.Tariscope.Parser.Parsers.Coral6000
{
    /// <summary>
    /// PLACEHOLDER starts at 100, so TRUNK1 and TRUNK2 are 101 and 102, which keeps them apart from
    /// the record field codes 1 to 13.
    /// </summary>
    public enum CoralFieldType : int
    {
        DATE = 1,
        TIME,
        ELAP,
        TKG,
        TK,
        MTR,
        ST,
        ACCT,
        IN,
        DIAL,
        XFERCALL,
        EXEPRIV,
        CPN,
        PLACEHOLDER = 100,
        TRUNK1,
        TRUNK2
    }

    /// <summary>
    /// Парсер АТС Coral 6000.
    /// </summary>
    public class ParserCoral6000 : ParserTextStream
    {
        private const string PBX_NAME = "Coral 6000";
        public CoralConfiguration Configuration;

        // Предыдущая строка
        private string previousRow;
        // Предыдущий звонок.
        private CallItem previousCall;
        // Текущий звонок.
        private CallItem currentCall;
        // Текущая строка, отделённая `\r\n`
        private Dictionary<CoralFieldType, string> currentRowFields;
        // Предыдущая строка, отделённая `\r\n`
        private Dictionary<CoralFieldType, string> previousRowFields;

        public override string PBXName => PBX_NAME;
        /// <summary>
        /// The IN column is recognised only as a single-character token, either 'Y' or 'A'.
        /// </summary>
        private readonly List<char> InValues = new() { 'Y', 'A' };

        public ParserCoral6000()
        {
        }
        
        public ParserCoral6000(string connectionString) : base(connectionString)
        {
        }

        public ParserCoral6000(string connectionString, CallsController databaseWriter) : base(connectionString, databaseWriter)
        {
        }

        /// <summary>
        /// Вызов команд парсера.
        /// </summary>
        /// <param name="parameters">Запрашиваемые команды.</param>
        /// <returns>Содержимое.</returns>
        public override object CustomCommand(string[] parameters)
        {
            // "EQUIPMENT" returns a fixed model string; every other command goes to the base
            // parser.
            if (parameters[0] == "EQUIPMENT")
                return "Coral 6000 v16.8";
            return base.CustomCommand(parameters);
        }

        /// <summary>
        /// Определение поддерживаемых функций.
        /// </summary>
        /// <param name="featureType">Функция, для которой нужно проверить поддержку.</param>
        /// <returns>Результат поддержки.</returns>
        public override bool IsSupported(PbxParserFeature featureType)
        {
            switch (featureType)
            {
                case PbxParserFeature.Title: return true;
                case PbxParserFeature.RecordCountInCallEntities: return true;
                case PbxParserFeature.UTF8: return true;
            default: return base.IsSupported(featureType);
            }
        }
        
        /// <summary>
        /// Выполняется при инициализации или при изменении станции.
        /// </summary>
        protected override void OnEquipmentChanged()
        {
            base.OnEquipmentChanged();
            // A fresh configuration is filled by ReadCdrFormat, replacing the field order that
            // ParseNextRow relies on.
            Configuration = ReadCdrFormat(new CoralConfiguration());
        }

        /// <summary>
        /// Парсирование блока.
        /// </summary>
        /// <param name="RawData">Пришедшие данные.</param>
        public override void ParseBlock(byte[] RawData)
        {
            // учитываем маркер конца файла для последнего вызова
            try
            {
                // Exceptions from the base parsing are logged and not rethrown, so the flush of
                // the held call below still runs.
                base.ParseBlock(RawData);
            }
            catch (Exception q)
            {
                global::Logger.Exception(q);
            }
            // At that point the held call is referenced by both currentCall and previousCall, so
            // saving currentCall and clearing the state releases the last call, which would
            // otherwise wait for a partner row.
            if (_internalBuffer.Length == 0) // не было конца строки (конец файла?)
                if (currentCall != null)
                {
                    DatabaseWriter.Save(currentCall);
                    currentCall = null;
                    previousRow = null;
                    previousCall = null;
                    previousRowFields = null;
                }
        }

        protected override void ParseRow(string row)
        {
            // Empty rows leave the held row untouched.
            if (string.IsNullOrEmpty(row))
                return;

            // ParseNextRow also compares the new row with the held one and, if they pair, rewrites
            // previousCall's direction and endpoints before either call is saved.
            currentCall = ParseNextRow(row);

            if (!string.IsNullOrEmpty(previousRow))
            {
                // The paired legs are saved, each one only if its IN field is not "Y". Then all
                // state is cleared, so the next row is compared with nothing.
                if (RelatedToOneCall())
                {
                    if (GetSmdrField(currentRowFields, CoralFieldType.IN) != "Y")
                        DatabaseWriter.Save(currentCall);
                    if (GetSmdrField(previousRowFields, CoralFieldType.IN) != "Y")
                        DatabaseWriter.Save(previousCall);
                    previousRow = null;
                    previousCall = null;
                    previousRowFields = null;
                    currentCall = null;
                    currentRowFields = null;
                    return;
                }

                // No pairing: the held call is saved, and the new row becomes the held one.
                DatabaseWriter.Save(previousCall);
                previousRow = row;
                previousCall = currentCall;
                previousRowFields = currentRowFields;
                return;
            }
            // There was no held row, so this row is only kept, waiting for a possible partner.
            previousRow = row;
            previousCall = currentCall;
            previousRowFields = currentRowFields;
        }

        /// <summary>
        /// Builds a CallItem from one row and leaves its parsed fields in currentRowFields, which
        /// ParseRow and RelatedToOneCall read afterwards.
        /// </summary>
        private CallItem ParseNextRow(string row)
        {
            CallItem call = DatabaseWriter.CreateCall();
            currentRowFields = new Dictionary<CoralFieldType, string>();
            row = row.TrimStart();
            if (Configuration.SerialNumberEnabled)
            {
                // Removes everything up to the first space. If there is no space, IndexOf gives -1
                // and Remove(0, 0) leaves the row unchanged.
                int _ = row.IndexOf(' ');
                row = row.Remove(0, _ + 1);
                row = row.TrimStart();
            }

            string cpn;
            string dial;

            string[] currentRowParts = row.Split(' ', StringSplitOptions.RemoveEmptyEntries);
            // i walks the configured fields and j walks the tokens, and the loop stops when either
            // list runs out, so trailing fields with no token are absent from the dictionary. Add
            // throws on a repeated key, so each field other than PLACEHOLDER may appear only once
            // in OnlineParms.
            for (int i = 0, j = 0; i < Configuration.OnlineParms.Count() && j < currentRowParts.Length; i++, j++)
            {
                // A placeholder still advances j, which discards one token.
                if (Configuration.OnlineParms[i] == CoralFieldType.PLACEHOLDER)
                    continue;
                if (Configuration.OnlineParms[i] == CoralFieldType.IN)
                    if (currentRowParts[j].Length != 1 || !InValues.Any(x => x == currentRowParts[j][0]))
                    {
                        currentRowFields.Add(Configuration.OnlineParms[i], string.Empty);
                        // When the token is not a valid IN value, IN is stored as empty and j is
                        // stepped back so the same token fills the next field. Example: with DIAL,
                        // IN, TKG and tokens "5551234 012", IN is "" and TKG is "012".
                        j--;
                        continue;
                    }
                currentRowFields.Add(Configuration.OnlineParms[i], currentRowParts[j].Trim());
            }

            try
            {
                // ELAP is read as total seconds, then a colon, then milliseconds. Example:
                // "125:40" gives 0 h, 2 min, 5 s and 40 ms, which is 125.04 s and rounds to 125;
                // "125:600" would round to 126.
                string[] elapsedparts = currentRowFields[CoralFieldType.ELAP].Split(':');
                int longdur = int.Parse(elapsedparts[0]);
                int shortdur = int.Parse(elapsedparts[1]);
                var duration = new TimeSpan(0, longdur / 3600, longdur / 60 % 60, longdur % 60, shortdur);
                call.CallDurationSeconds = (int)Math.Round(duration.TotalSeconds, 0);
            }
            catch (Exception w)
            {
                // A missing or malformed ELAP is only logged, and the duration keeps whatever
                // value CreateCall gave it.
                global::Logger.Exception(w);
            }

            // Метод расчета касательства к году совершения звонка.
            try // без try/catch возможно возникновение исключения System.ArgumentOutOfRangeException
            {
                // The record carries no year. The latest year in which the date exists and is not
                // in the future is used.
                DateTime smdrdate = DateTime.ParseExact(currentRowFields[CoralFieldType.DATE] + "/2000", "MM/dd/yyyy", CultureInfo.InvariantCulture);
                // Only hours and minutes are read, so the call time always has zero seconds.
                string[] timeparts = currentRowFields[CoralFieldType.TIME].Split(':');
                int hours = int.Parse(timeparts[0]);
                int minutes = int.Parse(timeparts[1]);
                TimeSpan exacttime = new(hours, minutes, 0);

                int year = DateTime.Now.Year;
                // Year 2000 is a leap year, so "02/29" parses and then steps back to the nearest
                // leap year that is not in the future. A month and day later than today in the
                // current year falls back one year.
                while (smdrdate.Day > DateTime.DaysInMonth(year, smdrdate.Month) || new DateTime(year, smdrdate.Month, smdrdate.Day) > DateTime.Today)
                    year--;

                call.CallDateTime = new DateTime(year, smdrdate.Month, smdrdate.Day, exacttime.Hours, exacttime.Minutes, exacttime.Seconds);
            }
            catch (Exception e)
            {
                global::Logger.Exception(e);
            }

            // CPN and DIAL are read directly rather than through GetSmdrField, so the row must
            // supply both; a leading letter on CPN is stripped, so "A5551234" becomes "5551234".
            cpn = currentRowFields[CoralFieldType.CPN];
            dial = currentRowFields[CoralFieldType.DIAL];
            if (char.IsLetter(cpn[0]))
            {
                cpn = cpn[1..];
            }

            call.CallDirection = CallDirection.Unknown;
            // The held row is compared here with its own fields. If the rows pair, both legs are
            // marked Internal only when both TKG values are "---"; otherwise both are marked
            // Transit.
            if (previousRow != null && RelatedToOneCall())
            {
                if (GetSmdrField(previousRowFields, CoralFieldType.TKG) == "---" && currentRowFields[CoralFieldType.TKG] == "---")
                {
                    call.CallDirection = CallDirection.Internal;
                    previousCall.CallDirection = CallDirection.Internal;
                }
                else
                {
                    call.CallDirection = CallDirection.Transit;
                    previousCall.CallDirection = CallDirection.Transit;
                }
            }
            else
            {
                // For an unpaired row: CPN equal to the station and IN not "Y" means Outgoing;
                // DIAL equal to the station and IN "Y" means Incoming; anything else is Transit.
                if (cpn == currentRowFields[CoralFieldType.ST] && currentRowFields[CoralFieldType.IN] != "Y")
                    call.CallDirection = CallDirection.Outgoing;
                else if (dial == currentRowFields[CoralFieldType.ST] && currentRowFields[CoralFieldType.IN] == "Y")
                    call.CallDirection = CallDirection.Incoming;
                else
                    call.CallDirection = CallDirection.Transit;
            }

            // The trunk-side leg is built from the trunk group and the trunk, and serves as the
            // originator or terminator depending on direction.
            string orig = ParserCommon.FormatTrunkLeg(currentRowFields[CoralFieldType.TKG], currentRowFields[CoralFieldType.TK]);

            switch (call.CallDirection)
            {
                case CallDirection.Incoming:
                    // For an incoming call the trunk leg originates, the station answers, CPN
                    // becomes CLID and DIAL becomes DNIS.
                    call.Originator = orig;
                    call.Terminator = currentRowFields[CoralFieldType.ST];
                    call.CLID = cpn;
                    call.DNIS = dial;
                    break;
                case CallDirection.Outgoing:
                    // For an outgoing call the station originates and the trunk leg terminates.
                    call.Originator = currentRowFields[CoralFieldType.ST];
                    call.Terminator = orig;
                    call.Dialnumber = dial;
                    break;
                case CallDirection.Internal:
                    // For internal calls each leg takes TK as originator and ST as terminator from
                    // its own row. The current DIAL is copied to the held leg, and the held leg's
                    // CLID is cleared.
                    call.Originator = currentRowFields[CoralFieldType.TK];
                    call.Terminator = currentRowFields[CoralFieldType.ST];
                    call.Dialnumber = dial;
                    previousCall.Originator = previousRowFields[CoralFieldType.TK];
                    previousCall.Terminator = previousRowFields[CoralFieldType.ST];
                    previousCall.Dialnumber = dial;
                    previousCall.CLID = string.Empty;
                    break;
                case CallDirection.Transit:
                    // For transit calls the terminator is a trunk leg made from the trunk group
                    // and the station field.
                    string term = ParserCommon.FormatTrunkLeg(currentRowFields[CoralFieldType.TKG], currentRowFields[CoralFieldType.ST]);
                    call.Originator = orig;
                    call.Terminator = term;
                    call.CLID = cpn;
                    call.Dialnumber = dial;
                    break;
                case CallDirection.Unknown:
                    term = ParserCommon.FormatTrunkLeg(currentRowFields[CoralFieldType.TKG], currentRowFields[CoralFieldType.ST]);
                    call.Originator = orig;
                    call.Terminator = term;
                    call.Dialnumber = dial;
                    call.CLID = cpn;
                    break;
            }
            return call;
        }

        /// <summary>
        /// Проверяет принадлежность данных строк к одному звонку.
        /// Для этого проверяет время, дату и поля
        /// с транком и внутренним адресом на попарное совпадение.
        /// </summary>
        /// <returns>Является ли данные строки одним звонком.</returns>
        private bool RelatedToOneCall()
        {
            // Date and time must match exactly. At least one of DIAL or CPN must also match.
            if (GetSmdrField(currentRowFields, CoralFieldType.DATE) != GetSmdrField(previousRowFields, CoralFieldType.DATE)) return false;
            if (GetSmdrField(currentRowFields, CoralFieldType.TIME) != GetSmdrField(previousRowFields, CoralFieldType.TIME)) return false;
            if (GetSmdrField(currentRowFields, CoralFieldType.DIAL) != GetSmdrField(previousRowFields, CoralFieldType.DIAL)
                && GetSmdrField(currentRowFields, CoralFieldType.CPN) != GetSmdrField(previousRowFields, CoralFieldType.CPN)) return false;

            // берём предпочтительные поля транка
            var currentTrunk1 = GetSmdrField(currentRowFields, CoralFieldType.TRUNK1);
            var currentTrunk2 = GetSmdrField(currentRowFields, CoralFieldType.TRUNK2);
            var previousTrunk1 = GetSmdrField(previousRowFields, CoralFieldType.TRUNK1);
            var previousTrunk2 = GetSmdrField(previousRowFields, CoralFieldType.TRUNK2);
            // TRUNK1/TRUNK2 are used only when all four values are present; otherwise TK/ST are
            // compared instead. An unconfigured field reads as empty here, which forces the
            // fallback.
            if (string.IsNullOrEmpty(currentTrunk1) || string.IsNullOrEmpty(currentTrunk2) || string.IsNullOrEmpty(previousTrunk1) || string.IsNullOrEmpty(previousTrunk2))
            {
                currentTrunk1 = GetSmdrField(currentRowFields, CoralFieldType.TK);
                currentTrunk2 = GetSmdrField(currentRowFields, CoralFieldType.ST);
                previousTrunk1 = GetSmdrField(previousRowFields, CoralFieldType.TK);
                previousTrunk2 = GetSmdrField(previousRowFields, CoralFieldType.ST);
            }

            // The legs must be crossed. Example: held row TK=012, ST=205 and new row TK=205,
            // ST=012 pair up; the same values in the same order do not.
            return currentTrunk1 == previousTrunk2 && currentTrunk2 == previousTrunk1;
        }

        /// <summary>
        /// A missing field reads as an empty string, so two rows that both lack a field count as
        /// equal on it.
        /// </summary>
        private string GetSmdrField(Dictionary<CoralFieldType, string> fields, CoralFieldType fieldType)
        {
            if (fields.ContainsKey(fieldType))
                return fields[fieldType];
            return string.Empty;
        }
    }
}
