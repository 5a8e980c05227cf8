/*
 * Reads fixed-width call rows from a Platan PBX and saves one call per valid row. IsValidRow
 * normalizes and checks a row. GetFieldsValues then cuts it into seven trimmed columns using the
 * widths in _fieldsLengths, and FillCallItem sets time, duration, direction and the originator and
 * terminator legs from the record type. Adjacent columns are separated by one character, so each
 * offset is the sum of the earlier widths plus one per column.
 */
using System;
using System.Collections.Generic;

using QuataRo.Tariscope.Parser;
using QuataRo.Tariscope.Common;
using QuataRo.Tariscope.DatabaseModel;

namespace QuataRo.Tariscope.Parser.Equipment
{
    public class ParserPlatanServerLibra : ParserTextStream
    {
        private const string PBX_NAME = "Platan PBX Server Libra";

        public ParserPlatanServerLibra() { } 

        public ParserPlatanServerLibra(string connectionString) : base(connectionString) { }

        public ParserPlatanServerLibra(string connectionString, CallsController databaseWriter) : base(connectionString, databaseWriter) { }

        /// <summary>
        /// Answers EQUIPMENT with the PBX name and PREFERREDSOURCE with "TCP Client"; other
        /// commands go to the base class.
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

        public override bool IsSupported(PbxParserFeature featureType)
        {
            switch (featureType)
            {
                case (PbxParserFeature)PbxParserFeatureMore.OnlineParser:
                    return true;
            }

            return base.IsSupported(featureType);
        }

        public override string PBXName => PBX_NAME;

        enum FieldName
        {
            Date,
            Time,
            Ext,
            CO,
            DialNumber,
            Duration,
            RecType
        }

        /// <summary>
        /// Offsets come from walking these entries in insertion order. That gives Date at 0, Time
        /// at 9, Ext at 18, CO at 35, DialNumber at 39, Duration at 64 and RecType at 73, so a full
        /// row needs 74 characters.
        /// </summary>
        private static readonly Dictionary<FieldName, int> _fieldsLengths = new Dictionary<FieldName, int>
        {
            {FieldName.Date, 8 },
            {FieldName.Time, 8 },
            {FieldName.Ext, 16 },
            {FieldName.CO, 3 },
            {FieldName.DialNumber, 24 },
            {FieldName.Duration, 8 },
            {FieldName.RecType, 1 }
        };
        
        protected override void ParseRow(string row)
        {
            if (!IsValidRow(ref row))
                { return; }

            var fields = GetFieldsValues(row);
            var call = DatabaseWriter.CreateCall();
            FillCallItem(call, fields);
            DatabaseWriter.Save(call);
        }

        private static void FillCallItem(CallItem call, Dictionary<FieldName, string> fields)
        {
            var startDateTimeValue = $"{fields[FieldName.Date]} {fields[FieldName.Time]}";
            call.CallDateTime = DateTime.ParseExact(startDateTimeValue, "yy-MM-dd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture);
            call.CallDurationSeconds = (int)TimeSpan.Parse(fields[FieldName.Duration]).TotalSeconds;

            // RecType 0 is internal, 1 outgoing and 2 incoming. Any other digit leaves direction
            // and legs unset, but the call is still saved; a non-digit makes int.Parse throw.
            switch (int.Parse(fields[FieldName.RecType]))
            {
                case 0: //MO/MT 
                    call.CallDirection = CallDirection.Internal;
                    call.Originator = fields[FieldName.Ext];
                    call.Terminator = fields[FieldName.DialNumber];
                    break;

                case 1: //MO-CO
                    call.CallDirection = CallDirection.Outgoing;
                    call.Originator = fields[FieldName.Ext];                    
                    // Dashes in the CO column count as zeros, so "-12" becomes "012" and then
                    // trunk 12.
                    var co = fields[FieldName.CO].Replace('-', '0');
                    call.Terminator = ParserCommon.FormatTrunkLeg(int.Parse(co));
                    call.Dialnumber = fields[FieldName.DialNumber];
                    break;

                case 2: //MT-mTF/CO
                    call.CallDirection = CallDirection.Incoming;
                    call.Originator = ParserCommon.FormatTrunkLeg(int.Parse(fields[FieldName.CO].Replace('-', '0')));
                    call.Terminator = fields[FieldName.Ext];
                    call.CLID = fields[FieldName.DialNumber];
                    break;
            }

        }

        private static bool IsValidRow(ref string row)
        {
            // A 75-character row loses the character at index 39, the first position of
            // DialNumber, which brings it back to the 74-character layout.
            if (row.Length == 75)
                row = row.Remove(39, 1);

            if (row.Length < 74)
                return false;
            // Only the Date and Duration columns are checked here. The Time, CO and RecType
            // columns are parsed later with ParseExact and int.Parse, which throw on malformed
            // text.
            if (!DateTime.TryParseExact(row.Substring(0, _fieldsLengths[FieldName.Date]), "yy-MM-dd", 
                System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.None, out _))
                return false;
            if (!DateTime.TryParseExact(row.Substring(64, _fieldsLengths[FieldName.Duration]), "HH:mm:ss",
                System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.None, out _))
                return false;

            return true;
        }

        private static Dictionary<FieldName, string> GetFieldsValues(string row)
        {
            var fields = new Dictionary<FieldName, string>();
            var startingField = 0;
            foreach (var field in _fieldsLengths)
            {
                fields.Add(field.Key, row.Substring(startingField, field.Value).Trim());
                startingField += field.Value + 1;
            }
            return fields;
        }
    }
}
