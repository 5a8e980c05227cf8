/*
 * Parses comma-separated call rows from a text stream into call records, one row per call, and
 * saves each one through DatabaseWriter. ParseRow drops blank rows and splits the rest.
 * ParseRowDetails reads fields by fixed position, takes the direction from the equipment's DN
 * ranges when DNPlanes has any, and fills the record by direction. The DN-plan helpers query the
 * database for every row.
 */
using System;
using System.Collections.Generic;
using Microsoft.Data.SqlClient;
using QuataRo.Tariscope.Common;
using QuataRo.Tariscope.Parser.Parsers.Ribbon;
using QuataRo.Tariscope.Parsers;
using QuataRo.Tariscope.Parsers.Client;

namespace QuataRo.Tariscope.Parser.Parsers
{
    public class ParserTerratel : ParserTextStream
    {
        /// <summary>
        /// Read only by GetItem.
        /// </summary>
        private Dictionary<string, int> _fieldIndexes;
        private const string PBX_NAME = "Terratel";

        public ParserTerratel()
        {
        }

        public ParserTerratel(string connectionString) : base(connectionString)
        {
        }

        public ParserTerratel(string connectionString, CallsController databaseWriter) : base(connectionString,
            databaseWriter)
        {
        }

        /// <summary>
        /// parameters[0] selects the answer, and unknown keys go to the base class; an empty array
        /// throws before the switch.
        /// </summary>
        public override object CustomCommand(string[] parameters)
        {
            switch (parameters[0])
            {
                case "EQUIPMENT":
                    return "Terratel parser";
                case "PREFERREDSOURCE":
                    return "TCP Client";
                default:
                    return base.CustomCommand(parameters);
            }
        }

        public override bool IsSupported(PbxParserFeature featureType)
        {
            return base.IsSupported(featureType);
        }

        public override string PBXName => PBX_NAME;

        /// <summary>
        /// Rows that are null or only whitespace are ignored; the others are split on commas by
        /// CsvSplit.
        /// </summary>
        protected override void ParseRow(string row)
        {
            if (row == null || row.Trim() == "")
                return;
            string[] fields = row.CsvSplit(',');
            ParseRowDetails(fields);
        }

        /// <summary>
        /// Fields are read by position: 0 and 1 are the two numbers, 4 the call time, 8 and 9 the
        /// values behind ring time and duration, 10 and 13 line ids, 14 the terminate reason. A
        /// short or malformed row throws, and nothing here catches it.
        /// </summary>
        protected void ParseRowDetails(string[] fields)
        {
            // Checked again on every row.
            bool isDNplanForPBX = IsDNplanForPBX(_equipmentId);
     

            CallItem call = DatabaseWriter.CreateCall();

            
            string ani = fields[0];
            string dnis = fields[1];
            // IsInDNplan returns true when a number is outside all ranges; without a DN plan every
            // call is Internal.
            if (isDNplanForPBX == true)
            {
                bool DNlayoutIsInDNplan = false;
                bool DNlayoutTerminatIsInDNplan = false;
                DNlayoutIsInDNplan = IsInDNplan(ani);
                DNlayoutTerminatIsInDNplan = IsInDNplan(dnis);
                call.DetectCallDirection(DNlayoutIsInDNplan, DNlayoutTerminatIsInDNplan);
            }
            else
            {
                call.CallDirection = CallDirection.Internal;
            }

           

            call.CallDurationSeconds = Convert.ToInt32(fields[9]);
            // Ring time is field 8 minus the duration. Example: field 8 = 45 and field 9 = 30 give
            // 15.
            call.RingTimeSeconds = Convert.ToInt32(fields[8]) - call.CallDurationSeconds;    
            call.CallDateTime = Convert.ToDateTime(fields[4]);
            call.TerminateReason = (EnumTerminateReason) Convert.ToInt32(fields[14]);
            switch (call.CallDirection)
            {
                case CallDirection.Incoming:
                    call.CLID = ani;
                    call.Terminator = dnis;
                    // "L000" is prefixed to field 10 for the originator and to field 13 for the
                    // terminator.
                    call.Originator = "L000" + fields[10];
                    break;
                case CallDirection.Outgoing:
                    call.Originator = ani;
                    call.Terminator = "L000" + fields[13];
                    call.Dialnumber = dnis;
                    break;
                case CallDirection.Transit:
                    call.Originator = ani;
                    call.Terminator = dnis;
                    call.Dialnumber = dnis;
                    break;
                case CallDirection.Internal:
                    call.Originator = "L000" + fields[10];
                    call.Terminator = "L000" + fields[13];
                    call.CLID = ani;
                    call.Dialnumber = dnis;
                    break;
            }
            DatabaseWriter.Save(call, null);
        }

        /// <summary>
        /// Returns "" for any failure of the lookup, such as an unknown name, a null dictionary or
        /// an index past the end of the row.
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

        /// <summary>
        /// True when DNPlanes has any row for pbxid; database errors are not caught.
        /// </summary>
        private bool IsDNplanForPBX(int pbxid)
        {
            bool result = false;
            using (var conn = new SqlConnection(_connectionString))
            {
                conn.Open();
                using (var readDNplan = MSSQL.NewQuery(conn, "SELECT ID FROM DNPlanes WHERE PBXID = " + pbxid.ToString(), 30).ExecuteReader())
                {
                    while (readDNplan.Read())
                    {
                        result = true;
                        break;
                    }
                }
            }
            return result;
        }

        /// <summary>
        /// Returns true when DN lies in no range (inclusive bounds) and false when one contains it.
        /// Ranges are reloaded on each call, and DN must be numeric.
        /// </summary>
        private bool IsInDNplan(string DN)
        {
            bool result = true;
            DNrange range = new DNrange();
            List<DNrange> DNranges = new List<DNrange>();
            DNranges = range.GetRangeList(_equipmentId, _connectionString);
            long DNfromCall = Convert.ToInt64(DN);

            foreach (var item in DNranges)
            {
                if (DNfromCall >= Convert.ToInt32(item.FromDN) && DNfromCall <= Convert.ToInt32(item.ToDN))
                {
                    result = false;
                    break;
                }
            }
            return result;
        }
    }
}
