using System;
using System.Globalization;
using System.Linq;
using QuataRo.Tariscope.Common;

namespace QuataRo.Tariscope.Parser.Parsers
{
    public class ParserM200 : ParserTextStream
    {
        /// <summary>
        /// Gets the pbx equipment name.
        /// </summary>
        /// <value>The pbx equipment name.</value>
        public override string PBXName { get { return "M-200"; } }
        
        private readonly string datePatern = "dd-MM-yy HH':'mm':'ss";

        /// <summary>
        /// Initializes a new instance of the <see cref="ParserM200"/> class.
        /// </summary>
        public ParserM200() { }

        /// <summary>
        /// Initializes a new instance of the <see cref="ParserM200"/> class.
        /// </summary>
        /// <param name="connectionString">An OLEDB Connection string.</param>
        public ParserM200(string connectionString)
            : base(connectionString) { }

        /// <summary>
        /// Initializes a new instance of the <see cref="ParserM200"/> class.
        /// </summary>
        /// <param name="connectionString">An OLEDB Connection string.</param>
        /// <param name="databaseWriter">The database writer will be used to save calls.</param>
        public ParserM200(string connectionString, CallsController databaseWriter)
            : base(connectionString, databaseWriter) { }

        /// <summary>
        /// Processes the custom commands.
        /// </summary>
        /// <param name="parameters">The parameters.</param>
        /// <returns>
        /// Dependants of command to be executed.
        /// </returns>
        public override object CustomCommand(string[] parameters)
        {
            switch (parameters[0])
            {
                case "EQUIPMENT": return this.PBXName;
                case "PREFERREDSOURCE": return "File";
                default: return base.CustomCommand(parameters);
            }
        }

        /// <summary>
        /// Get call direction from M200 types.
        /// </summary>
        /// <param name="incoming">Incoming part of call record.</param>
        /// <param name="outgoing">Outgoing part of call record.</param>
        /// <returns>Parsed call direction.</returns>
        private CallDirection GetCallDirection(string incoming, string outgoing)
        {
            // Direction comes from the first letters of the incoming and outgoing fields: A on one
            // side and C on the other split in and out, C on both is transit, A on both is
            // internal.
            if ((incoming[0] == 'A') && (outgoing[0] == 'C'))
                return CallDirection.Outgoing;
            else if ((incoming[0] == 'C') && (outgoing[0] == 'A'))
                return CallDirection.Incoming;
            else if ((incoming[0] == 'C') && (outgoing[0] == 'C'))
                return CallDirection.Transit;
            else if ((incoming[0] == 'A') && (outgoing[0] == 'A'))
                return CallDirection.Internal;
            return CallDirection.Unknown;
        }

        /// <summary>
        /// Get call datetime from M200 format.
        /// </summary>
        /// <param name="date">Date of call</param>
        /// <param name="time">Time of call</param>
        /// <returns>Parsed Date</returns>
        private DateTime GetCallDateTime(string date, string time)
        {
            // Date and time fields form e.g. "15-03-24 14:22:05"; ParseExact throws on any other
            // layout.
            return DateTime.ParseExact(date+ " "+ time, datePatern, CultureInfo.InvariantCulture);
        }

        /// <summary>
        /// Parses the row text.
        /// </summary>
        /// <param name="RowText">The row text.</param>
        protected override void ParseRow(string RowText)
        {
            // Leading spaces are trimmed so splitting on single spaces gives exactly 11 fields on
            // valid rows.
            RowText = RowText.TrimStart();
            if (!IsRowValid(RowText)) return;
            var parts = RowText.Split(' ');

            var call = DatabaseWriter.CreateCall();

            call.CallDirection = GetCallDirection(parts[0], parts[3]);
            call.CallDateTime = GetCallDateTime(parts[6], parts[7]);

            // Gateway legs use characters 1-6 of the field; Undefined rows keep no parties.
            switch (call.CallDirection)
            {
                case Common.CallDirection.Incoming:
                    call.Originator = ParserCommon.FormatGateway(parts[0].Substring(1, 6));
                    call.Terminator = parts[1];
                    call.CLID = parts[2];
                    break;
                case Common.CallDirection.Outgoing:
                    call.Originator = parts[1];
                    call.Terminator = ParserCommon.FormatGateway(parts[3].Substring(1, 6));
                    call.Dialnumber = parts[2];
                    break;
                case Common.CallDirection.Transit:
                    call.Originator = ParserCommon.FormatGateway(parts[0].Substring(1, 6));
                    call.Terminator = ParserCommon.FormatGateway(parts[3].Substring(1, 6));
                    call.CLID = parts[1];
                    call.Dialnumber = parts[2];
                    break;
                case Common.CallDirection.Internal:
                    call.Originator = parts[1];
                    call.Terminator = parts[2];
                    break;
            }
            // A zero duration marks the call as abandoned; a non-numeric duration leaves the
            // record type unset.
            if (int.TryParse(parts[9], out int duration))
            {
                call.CallDurationSeconds = duration;
                call.RecordType = duration > 0 ? RecordTypeEnum.Regular : RecordTypeEnum.NotAnswered;
            }

            if (int.TryParse(parts[8], out int ringTime))
            {
                call.RingTimeSeconds = ringTime;
            }
            // Any integer is cast to the terminate reason enum, which does not itself throw.
            try
            {
                if (int.TryParse(parts[10], out int terminic))
                {
                    call.TerminateReason = (EnumTerminateReason)terminic;
                }
            }
            catch
            {
                call.TerminateReason = EnumTerminateReason.Unknown;
            }

            DatabaseWriter.Save(call);
        }

        private static bool IsRowValid(string row)
        {
            // Consecutive spaces produce empty fields, so padded rows fail this count and are
            // dropped.
            return (row.Split(' ').Count() == 11);
        }
    }
}
