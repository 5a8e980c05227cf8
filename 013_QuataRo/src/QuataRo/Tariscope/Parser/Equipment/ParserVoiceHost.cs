/*
 * Reads comma-separated Voicehost call exports, where a header row must come before the data rows
 * it describes. ParseRow splits each non-blank row and treats it as a header when its second
 * column is "Customer CLI". HandleHeader then maps each column name, with spaces removed, to its
 * position in _fieldIndexes. HandleRow looks up columns through GetItem using the names in
 * VoicehostFields and saves one call per data row.
 */
using System;
using System.Collections.Generic;
using QuataRo.Shared.Logger;
using QuataRo.Tariscope.DatabaseModel;
using QuataRo.Tariscope.Parser;
using QuataRo.Tariscope.Common;

namespace QuataRo.Tariscope.Parser.Equipment
{
    /// <summary>
    /// Header column names after spaces are removed, used as keys into _fieldIndexes.
    /// </summary>
    class VoicehostFields
    {
        public const string calling = "CustomerCLI";
        public const string called = "TelephoneNumberCalled";
        public const string callDate = "CallDate";
        public const string callTime = "CallTime";
        public const string duration = "Duration";
        public const string direction = "Direction";

    }

    public class ParserVoiceHost : ParserTextStream
    {
        public enum RecordType
        {
            Header,
            Record,
            Unknown
        }

        private Dictionary<string, int> _fieldIndexes;

        private const string PBX_NAME = "Voicehost";

        public ParserVoiceHost() { }

        public ParserVoiceHost(string connectionString) : base(connectionString) { }

        public ParserVoiceHost(string connectionString, CallsController databaseWriter) : base(connectionString, databaseWriter) { }

        public override object CustomCommand(string[] parameters)
        {
            switch (parameters[0])
            {
                case "EQUIPMENT":
                    return "Voicehost parser";

                case "PREFERREDSOURCE":
                    return "TCP Client";

                // PLAYCALL with a blank second parameter returns an empty string; with any other
                // value it falls through to the base class.
                case "PLAYCALL":
                    if (string.IsNullOrEmpty(parameters[1].Trim()))
                        return string.Empty;
                    break;
            }
            

            return base.CustomCommand(parameters);
        }

        public override bool IsSupported(PbxParserFeature featureType)
        {
            return base.IsSupported(featureType);
        }

        public override string PBXName
        { get { return PBX_NAME; } }

        private RecordType DetectRecordType(string[] fields)
        {
            // Any row whose second column is not exactly "Customer CLI" is handled as data.
            if (fields[1] == "Customer CLI")
                return RecordType.Header;

            return RecordType.Record;
        }

        protected override void ParseRow(string row)
        {
            if (row == null || row.Trim() == "")
                return;

            var fields =  row.CsvSplit(',');
            var rowType = DetectRecordType(fields);
            switch (rowType)
            {
                case RecordType.Header:
                    HandleHeader(fields);
                    break;

                case RecordType.Record:
                    HandleRow(fields);
                    break;
            }
        }


        protected void HandleRow(string[] fields)
        {
            var newCall = DatabaseWriter.CreateCall();
            var direction = GetItem(fields, VoicehostFields.direction); 
            newCall.CallDirection = direction == "I" ? CallDirection.Incoming : CallDirection.Outgoing;
            if (newCall.CallDirection == CallDirection.Outgoing)
            {
                newCall.Terminator = "G0.0.0.0";
                newCall.Originator = GetItem(fields, VoicehostFields.calling);
                newCall.Dialnumber = GetItem(fields, VoicehostFields.calling);
            }
            else
            {
                newCall.Originator = "G0.0.0.0";
                newCall.Terminator = GetItem(fields, VoicehostFields.called);
                newCall.CLID = GetItem(fields, VoicehostFields.calling);  
            }

            // Set for both directions from the called number, replacing the value assigned for
            // outgoing calls above.
            newCall.Dialnumber = GetItem(fields, VoicehostFields.called);
            var callDate = GetItem(fields, VoicehostFields.callDate);
            // Date and time must join into "dd/MM/yyyy HH:mm:ss"; rows read before any header get
            // empty strings here, and ParseExact throws.
            newCall.CallDateTime = DateTime.ParseExact(callDate + " " + GetItem(fields, VoicehostFields.callTime), "dd/MM/yyyy HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture);
            newCall.CallDurationSeconds = (int)TimeSpan.Parse(GetItem(fields, VoicehostFields.duration)).TotalSeconds;

            DatabaseWriter.Save(newCall);
        }

        

        private void HandleHeader(string[] fields)
        {
            // Each header replaces the previous mapping; two columns with the same name after
            // removing spaces make Add throw.
            _fieldIndexes = new Dictionary<string, int>();
            for (int i = 0; i < fields.Length; i++)
            {               
               _fieldIndexes.Add(fields[i].Replace(" ", ""), i);
            }
        }

        /// <summary>
        /// Returns an empty string when no header has been read, the column name is unknown, or the
        /// row is shorter than the header.
        /// </summary>
        private string GetItem(string[] fields, string fieldName)
        {
            try
            {
                return fields[_fieldIndexes[fieldName]];
            }
            catch
            {
                return "";
            }
        }

    }
}
