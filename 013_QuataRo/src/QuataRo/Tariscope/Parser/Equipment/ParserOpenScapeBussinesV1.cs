/*
 * Turns call-detail rows from the OpenScape Business PBX into saved call records. ParseRow accepts
 * only rows longer than 47 characters. It reads them either as pipe-separated values, skipping a
 * row that starts with "Date", or as fixed-width text that FieldsDetection cuts into 14 slots.
 * Both paths hand the same slot layout to ParseCompressedRow. That method derives the start time
 * and the ring and call durations, picks direction and record type from the type code, fills the
 * originator, terminator and number fields, and saves one call per row. Rows with type code 79 are
 * dropped without saving.
 */
using System;
using System.Linq;
using System.Globalization;

using QuataRo.Tariscope.Parser;
using QuataRo.Tariscope.Common;
using QuataRo.Tariscope.DatabaseModel;
using QuataRo.Shared.Logger;

namespace QuataRo.Tariscope.Parser.Equipment
{
    public class ParserOpenScapeBussinesV1 : ParserTextStream
    {
        public override string PBXName => "Unify OpenScape Business X";

        public ParserOpenScapeBussinesV1() { }

        public ParserOpenScapeBussinesV1(string connectionString) : base(connectionString) { }

        public ParserOpenScapeBussinesV1(string connectionString, CallsController databaseWriter) : base(connectionString, databaseWriter) { }

        /// <summary>
        /// EQUIPMENT returns the PBX name, and every other command is passed to the base class;
        /// parameters must hold at least one element.
        /// </summary>
        public override object CustomCommand(string[] parameters)
        {
            var command = parameters[0];
            if (command == "EQUIPMENT")
                return PBXName;             
            return base.CustomCommand(parameters);
        }

        /// <summary>
        /// Adds detailed charge status and online parsing to whatever features the base class
        /// reports.
        /// </summary>
        public override bool IsSupported(PbxParserFeature featureType)
        {
            switch (featureType)
            {
                case PbxParserFeature.DetailedChargeStatus:
                    return true;
                case (PbxParserFeature)PbxParserFeatureMore.OnlineParser:
                    return true;          
                default:
                    return base.IsSupported(featureType);
            }
        }

        protected override void ParseRow(string RowText)
        {
            // Rows of 47 characters or fewer are ignored without logging. Fixed-width rows must
            // also reach 114 characters for FieldsDetection to cut every slot up to the attendant
            // column.
            if (RowText.Length>47)
            {

                // A pipe anywhere in the row selects the delimited layout, whose split fields are
                // used in file order, so their positions must match the slot indexes
                // FieldsDetection produces.
                if (RowText.Contains("|"))
                {
                    if (IsValidRow(RowText))
                    {
                        var fields = RowText.Split('|');
                        ParseCompressedRow(fields);
                    }
                }
                else
                {
                    var fields = FieldsDetection(RowText);
                    ParseCompressedRow(fields);
                }
            }
           
        }

        /// <summary>
        /// Cuts a fixed-width row into the same 14-slot layout the delimited format uses. Slot 7 is
        /// always set to "X8", which routes incoming calls through the attendant and CO originator
        /// branch in ParseCompressedRow. Slot 13 (DNIS) stays null unless the row has at least 138
        /// characters.
        /// </summary>
        private string[] FieldsDetection(string cdrRow)
        {
            var fields = new string[14];// total 14 fields
            fields[0] = cdrRow.Substring(0, 8);//Date
            fields[1] = cdrRow.Substring(8, 8);//Time
            fields[2] = cdrRow.Substring(16, 3).Trim();//CO
            fields[3] = cdrRow.Substring(19, 16).Trim();//Line
            // An empty Line column is stored as "0".
            if (fields[3] == "")
            {
                fields[3] = "0";
            }          
            fields[4] = cdrRow.Substring(35, 5);//LineDur
            fields[5] = cdrRow.Substring(40, 8);//Duration
            fields[6] = cdrRow.Substring(48, 24).Trim();//Number
            // Removes one character at a time while the number starts with "00", so "00049"
            // becomes "0049" and then "049"; a single leading zero is kept.
            if (fields[6].Length>=2)
            {
                while (fields[6].Substring(0,2)== "00")
                {
                    fields[6] = fields[6].Substring(1);
                }
            }
            fields[7] = "X8";
            fields[8] = cdrRow.Substring(84, 2).Trim();//Type
            fields[9] = cdrRow.Substring(86, 11);//Card id
            fields[10] = cdrRow.Substring(99, 11);
            fields[11] = cdrRow.Substring(107, 5).Trim();//Unit ID
            fields[12] = cdrRow.Substring(112, 2).Trim();//Attendant 
            if(cdrRow.Length>=138)
            {
                fields[13] = cdrRow.Substring(115, Math.Min(24, cdrRow.Length - 115)).Trim();//DNIS
            }
            
            return fields;
        }
        private void ParseUncompressedRow(string[] Fields)
        {
            Logger.Error("Unsupported format of CDR row.");
        }

        private void ParseCompressedRow(string[] Fields)
        {
           
            var newCall = DatabaseWriter.CreateCall();
            //get ring duration
              
            TimeSpan ringDuration;
            // Each TryParseExact below leaves its result at zero, or DateTime.MinValue for the
            // date, when the text does not match, and the row is still saved with those values.
            TimeSpan.TryParseExact(Fields[4], @"mm\:ss", System.Globalization.CultureInfo.InvariantCulture, out ringDuration);

            //callduration
            TimeSpan callduration;
            TimeSpan.TryParseExact(Fields[5], @"hh\:mm\:ss", System.Globalization.CultureInfo.InvariantCulture, out callduration);

            DateTime valD;
            DateTime.TryParseExact(Fields[0], @"dd\.MM\.yy",
                System.Globalization.CultureInfo.InvariantCulture,
                DateTimeStyles.None, out valD);

            TimeSpan t2;
            TimeSpan.TryParseExact(Fields[1], @"hh\:mm\:ss", System.Globalization.CultureInfo.InvariantCulture, out t2);

            // The record's date and time mark the end of the call, so ring and talk time are
            // subtracted to get the start. Example: time 10:05:00, ring 00:30 and duration
            // 00:04:00 give a start of 10:00:30 on the record's date.
            newCall.CallDateTime = valD - (ringDuration + callduration) + t2;

            newCall.RingTimeSeconds = (int)ringDuration.TotalSeconds;
            newCall.CallDurationSeconds = (int)callduration.TotalSeconds;

            var skipRecord = false;

            // The type code in slot 8 selects direction and, for some codes, the record type.
            // Codes not listed leave the direction Unknown, and such calls are saved without
            // originator or terminator set here.
            switch (Fields[8])
            {
                case "31": //DDI In
                case "35": //DDI In.
                case "45": //DDI I
                case "1":
                case "3": //ARS
                case "5":
                    newCall.CallDirection = CallDirection.Incoming;
                    break;
                case "41": //DDI out
                case "42":
                case "49":
                case "2":
                case "4": //ARS
                case "6":
                    newCall.CallDirection = CallDirection.Outgoing;
                    break;
                case "7":
                    newCall.CallDirection = CallDirection.Incoming;
                    newCall.RecordType = RecordTypeEnum.Regular;
                    break;
                // Code 79 ends the method before anything is saved.
                case "79":
                    skipRecord = true;
                    break;
                case "8":
                    newCall.CallDirection = CallDirection.Outgoing;
                    newCall.RecordType = RecordTypeEnum.Regular;
                    break;
                case "39":                  
                case "36":
                case "9":
                    newCall.CallDirection = CallDirection.Outgoing;
                    newCall.RecordType = RecordTypeEnum.Transfer;
                    break;
                case "37":
                    newCall.CallDirection = CallDirection.Incoming;
                    newCall.RecordType = RecordTypeEnum.Transfer;
                    break;
                default:
                    newCall.CallDirection = CallDirection.Unknown;
                    break;
            }

            if (skipRecord)
            { return; }


            switch (newCall.CallDirection)
            {
                case CallDirection.Internal:
                    newCall.Originator = Fields[3]; //Line
                    newCall.Terminator = Fields[6]; //Number
                    break;
                case CallDirection.Incoming:
                    // Fixed-width rows always take this branch because FieldsDetection puts "X8"
                    // in slot 7; delimited rows take it only when their eighth field is "X8".
                    if (Fields[7]=="X8")
                    {
                        // Builds the incoming originator as "L" followed by the attendant
                        // zero-padded to three digits, then the CO number zero-padded to three
                        // digits. Example: attendant "5" and CO "12" give "L005012". A CO of
                        // length 0 adds nothing.
                        if (Fields[12].Length==2)
                            newCall.Originator = "L0" + Fields[12];
                        if (Fields[12].Length == 1)
                            newCall.Originator = "L00" + Fields[12];
                        if (Fields[12].Length == 0)
                            newCall.Originator = "L000";
                        if (Fields[2].Length == 2)
                            newCall.Originator = newCall.Originator + "0" + Fields[2];
                        if (Fields[2].Length == 1)
                            newCall.Originator = newCall.Originator + "00" + Fields[2];
                        if (Fields[2].Length == 3)
                            newCall.Originator = newCall.Originator + Fields[2];
                     
                        newCall.Terminator = Fields[3];//trunk 
                        newCall.CLID = Fields[6];//number 
                    }
                    else
                    {
                        // The trunk leg combines the CO column with the first three characters of
                        // the number, or the whole number if shorter. DNIS is copied only when the
                        // row has more than 13 fields.
                        newCall.Originator = ParserCommon.FormatTrunkLeg(Fields[2], Fields[6].Length > 3 ? Fields[6].Substring(0, 3) : Fields[6]);
                        newCall.Terminator = Fields[3];//trunk
                        newCall.CLID = Fields[6];//number
                        if (Fields.Length > 13)
                            newCall.DNIS = Fields[13];
                    }
                    break;
                case CallDirection.Outgoing:
                    newCall.Originator = Fields[3];//trunk
                    // The trunk leg is built the same way as for incoming calls, and the full
                    // number is kept as the dialed number.
                    newCall.Terminator = ParserCommon.FormatTrunkLeg(Fields[2], Fields[6].Length > 3 ? Fields[6].Substring(0, 3) : Fields[6]);//number
                    newCall.Dialnumber = Fields[6];
                    break;
            }
            DatabaseWriter.Save(newCall);
        }
      
        /// <summary>
        /// Rejects only rows starting with "Date", and runs for delimited rows only.
        /// </summary>
        private bool IsValidRow(string Row)
        { return !Row.StartsWith("Date"); }

          
    }
}
