/*
 * Turns each text row of the PBX call log into one call record and saves it through
 * DatabaseWriter. ParseRow skips empty rows and the column header, then reads each data row with a
 * single regular expression. The expression captures two route:trunk pairs, a timestamp, a
 * duration, a type code and two numbers. The type code sets the call direction. For incoming calls
 * the first route:trunk pair replaces the originator, and for outgoing calls the second pair
 * replaces the terminator.
 */
using QuataRo.Tariscope.Common;
using QuataRo.Tariscope.Parser;
using System;
using System.Globalization;

namespace QuataRo.Tariscope.Parser.Equipment2
{
    using System.Text.RegularExpressions;

    public class ParserElcom : ParserTextStream
    {
        /// <summary>
        /// Lists the row columns in row order and serves only as dictionary keys, so its numeric
        /// values never index regex groups.
        /// </summary>
        enum FieldsIndex
        {
            TML1_ROUTE,
            TML1_TRUNK,
            TML2_ROUTE,
            TML2_TRUNK,
            DateTime,
            Duration,
            Type,
            Originator,
            Terminator
        }

        /// <summary>
        /// Codes from the type column; the regex only admits 0-3, and codes 2 and 3 are treated the
        /// same.
        /// </summary>
        enum ElcomCallType
        {
            Internal = 0,
            Incoming = 1,
            Outgoing = 2,
            Outgoing2 = 3
        }

        private const string PBX_NAME = "Rustelcom Elcom";
        
        public ParserElcom()
            : base() { }
        public ParserElcom(string connectionString)
            : base(connectionString) { }
        public ParserElcom(string connectionString, CallsController databaseWriter)
            : base(connectionString, databaseWriter) { }

        /// <summary>
        /// Answers the two parser queries this class knows and passes any other command name to the
        /// base parser.
        /// </summary>
        public override object CustomCommand(string[] parameters)
        {
            switch (parameters[0])
            {
                case "EQUIPMENT":
                    return PBX_NAME;
                case "PREFERREDSOURCE":
                    return "TCP Client";
            }
            return base.CustomCommand(parameters);
        }

        /// <summary>
        /// Reports heuristic duplicate checking and first-line building as supported; every other
        /// feature is decided by the base class.
        /// </summary>
        public override bool IsSupported(PbxParserFeature featureType)
        {
            switch (featureType)
            {
                case PbxParserFeature.HeuristicDuplicityChecking:
                    return true;
                case PbxParserFeature.FirstCDRLineBuilder:
                    return true;
                default:
                    return base.IsSupported(featureType);
            }
        }

        public override string PBXName
        {
            get { return PBX_NAME; }
        }

        /// <summary>
        /// Rows that are empty, are the header, or fail the regex are dropped without saving a
        /// call.
        /// </summary>
        protected override void ParseRow(string row)
        {
            if (row.IsNullOrEmpty() || IsFirstRow(row))
            {
                return;
            }
            // Columns are separated by '|' and padded with spaces. The first two columns are pairs
            // of three digits joined by ':'. Then come a timestamp in dd.MM.yyyy HH:mm:ss, a digit
            // count, a single type digit 0-3, and two digit strings that may be empty.
            var m = Regex.Match(row, string.Format("^ *{0} *: *{0} *\\| *{0} *: *{0} *\\| *{1} *\\| *{2} *\\| *{3} *\\| *{4} *\\| *{4} *\\| *",
                "([0-9]{3})",
                "(((([0-2][0-9])|(3[01]))\\.((0[0-9])|(1[0-2]))\\.([0-9]{4})) ((([0-1][0-9])|(2[0-3])):([0-5][0-9]):([0-5][0-9])))",
                "([0-9]+)",
                "([0-3])",
                "([0-9]*)"));
            if (!m.Success)
            {
                return;
            }
            // The timestamp pattern holds fifteen capture groups (5 to 19), so duration, type,
            // originator and terminator follow as groups 20, 21, 22 and 23.
            var values = new System.Collections.Generic.Dictionary<FieldsIndex, string>
            {
                { FieldsIndex.TML1_ROUTE, m.Groups[1].Value },
                { FieldsIndex.TML1_TRUNK, m.Groups[2].Value },
                { FieldsIndex.TML2_ROUTE, m.Groups[3].Value },
                { FieldsIndex.TML2_TRUNK, m.Groups[4].Value },
                { FieldsIndex.DateTime, m.Groups[5].Value },
                { FieldsIndex.Duration, m.Groups[20].Value },
                { FieldsIndex.Type, m.Groups[21].Value },
                { FieldsIndex.Originator, m.Groups[22].Value },
                { FieldsIndex.Terminator, m.Groups[23].Value }
            };

            var call = DatabaseWriter.CreateCall();
            call.CallDateTime = System.DateTime.ParseExact(values[FieldsIndex.DateTime], "dd.MM.yyyy HH:mm:ss", CultureInfo.InvariantCulture);
            call.CallDurationSeconds = Int32.Parse(values[FieldsIndex.Duration]);
            call.Originator = values[FieldsIndex.Originator];
            call.Terminator = values[FieldsIndex.Terminator];
            // A zero duration marks the call as not answered; any other duration leaves RecordType
            // as CreateCall set it.
            if (call.CallDurationSeconds == 0)
                call.RecordType = RecordTypeEnum.NotAnswered;
            switch ((ElcomCallType)Convert.ToInt32(values[FieldsIndex.Type]))
            {
                case ElcomCallType.Internal:
                    call.CallDirection = CallDirection.Internal;
                    break;
                case ElcomCallType.Incoming:
                    call.CallDirection = CallDirection.Incoming;
                    // For incoming calls the number read from the row becomes the CLID, and the
                    // originator is rebuilt from the first route and trunk.
                    call.Originator = ParserCommon.FormatTrunkLeg(values[FieldsIndex.TML1_ROUTE], values[FieldsIndex.TML1_TRUNK]);
                    call.CLID = values[FieldsIndex.Originator];
                    break;
                case ElcomCallType.Outgoing:
                case ElcomCallType.Outgoing2:
                    call.CallDirection = CallDirection.Outgoing;
                    // For outgoing calls the dialled number keeps the row's terminator, and the
                    // terminator becomes the second route and trunk.
                    call.Terminator = ParserCommon.FormatTrunkLeg(values[FieldsIndex.TML2_ROUTE], values[FieldsIndex.TML2_TRUNK]);
                    call.Dialnumber = values[FieldsIndex.Terminator];
                    break;
                default:
                    break;
            }
            DatabaseWriter.Save(call);
        }

        /// <summary>
        /// Matches the header row, which starts with the column titles TML1 and TML2 separated by
        /// '|'.
        /// </summary>
        static bool IsFirstRow(string str)
        {
            return Regex.IsMatch(str, @"^ *TML1 *\| *TML2 *\| *");
        }
    }
}
