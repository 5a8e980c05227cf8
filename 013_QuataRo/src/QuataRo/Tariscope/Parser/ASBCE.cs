/*
 * Reads comma-separated records from an Avaya session border controller stream and turns them into
 * call items. A row whose first field is "Ipcs Id" is a header; it rebuilds the map from column
 * name to index that every later lookup uses. A row whose first field is 2 is a call record. When
 * the CrateTable setting is on and a header has been seen, each record is also stored raw in a SQL
 * table through a stored procedure generated from the current header names. Records are paired by
 * SessionId: the first is held in a cache, and the second one saves its call and clears the entry.
 */
using Microsoft.Data.SqlClient;
using QuataRo.Tariscope.Common;
using QuataRo.Tariscope.DatabaseModel;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;

namespace QuataRo.Tariscope.Parser
{
    public class ASBCEParser : ParserTextStream
    {
        public enum RecordType { Header, Record, Unknown };
        /// <summary>
        /// Format settings reloaded on each equipment change; its CrateTable flag decides whether
        /// raw rows go to SQL.
        /// </summary>
        CDRFormatASBCE _cdrFormat;
        String tableName = "ASBCEdata";
        StringBuilder allHeaders,allHeadersWithAt,allHeadersWithType;



        /// <summary>
        /// Maps each header name, with its spaces removed, to its column index. It stays null until
        /// the first header arrives, and until then GetItem returns "" for every field.
        /// </summary>
        Dictionary<string, int> _fieldIndexes;
        /// <summary>
        /// Keyed by SessionId, it holds the call from the first record of a pair until the second
        /// record arrives.
        /// </summary>
        Dictionary<String, CallItem> cache = new Dictionary<String, CallItem>();
        public ASBCEParser() { }
        public ASBCEParser(string connectionString) : base(connectionString) { }
        public ASBCEParser(string connectionString, CallsController databaseWriter) : base(connectionString, databaseWriter) { }
        private const string PBX_NAME = "ASBCE";

        bool Orig = true, Term = true;

        protected override void OnEquipmentChanged()
        {

            base.OnEquipmentChanged();
            // The instance passed in has CrateTable set to true.
            _cdrFormat = ReadCdrFormat<CDRFormatASBCE>(new CDRFormatASBCE() { CrateTable = true });
        }

        public override object CustomCommand(string[] parameters)
        {
            // Reading parameters[1] for PLAYCALL needs at least two elements; a blank second
            // parameter short-circuits to an empty string.
            switch (parameters[0])
            {
                case "EQUIPMENT": return "AVAYA Session Border Controller for Enterprise";
                case "PREFERREDSOURCE": return "TCP Client";
                case "PLAYCALL": if (string.IsNullOrEmpty(parameters[1].Trim())) return string.Empty; break;
            }
            return base.CustomCommand(parameters);
        }

        public override bool IsSupported(PbxParserFeature featureType)
        {
            switch (featureType)
            {
                case PbxParserFeature.ExtendedCdrInformationDatabase:
                    return true;
            }
            return base.IsSupported(featureType);
        }

        public override string PBXName
        {
            get { return PBX_NAME; }
        }

        private RecordType DetectRecordType(string[] fields)
        {
            // For example, a row starting "2," is a Record, "1," is Unknown and is dropped, and
            // "Ipcs Id" is a Header.
            if (fields[0] == "Ipcs Id") return RecordType.Header;
            int res;
            if (int.TryParse(fields[0], out res))
            {
                if (res == 2) return RecordType.Record;
            }
            return RecordType.Unknown;
        }

        protected override void ParseRow(string row)
        {
            if (row == null || row.Trim() == "") return;
            // Splitting uses CsvSplit, so the header and data fields line up by position with the
            // indexes stored in _fieldIndexes.
            string[] fields = row.CsvSplit(',');

            switch (DetectRecordType(fields))
            {
                case RecordType.Header:
                    HandleHeader(fields);
                    break;
                case RecordType.Record:
                    HandleRow(fields);
                    break;
                case RecordType.Unknown:
                default: return;
            }
        }


        /// <summary>
        /// Builds a call from the mapped columns, sets its direction, then optionally stores the
        /// raw row. It stops without saving if ConnectTime or Duration is empty.
        /// </summary>
        protected void HandleRow(string[] fields)
        {

            Orig = false; Term = false;
            CallItem newCall = DatabaseWriter.CreateCall();
            newCall.Originator = GetItem(fields, "FromDomain");
            if (GetItem(fields, "FromDomain").Contains("."))
            {
                newCall.Originator = "G" + newCall.Originator;
            }
            newCall.Terminator = GetItem(fields, "ToDomain");
            if (GetItem(fields, "ToDomain").Contains("."))
            {
                newCall.Terminator = "G" + newCall.Terminator;
            }
            newCall.CLID = GetItem(fields, "FromUsername");
            newCall.Dialnumber = GetItem(fields, "ToUsername");
            // The flag is true whenever the name contains an uppercase G, so a dotless domain that
            // already contains "G" also counts.
            Orig = (newCall.Originator.Contains("G"));
            Term = (newCall.Terminator.Contains("G"));
            newCall.DetectCallDirection(Orig, Term);
            // Runs before the time and duration checks, so rows that return early below still have
            // their raw fields stored here.
            if (_cdrFormat.CrateTable && _fieldIndexes != null)
            {
                ExecuteSP(fields);
            }

            // GetItem returns "" for a missing or unparsable ConnectTime, so such rows are neither
            // saved nor cached.
            if (GetItem(fields, "ConnectTime") == "") { return; }
            newCall.CallDateTime = (DateTime.Parse(GetItem(fields, "ConnectTime")));
            if (GetItem(fields, "Duration") == "") { return; }
            // int.Parse throws if Duration holds anything other than an integer.
            newCall.CallDurationSeconds = int.Parse(GetItem(fields, "Duration"));

            // The first record with a SessionId is cached. The next record with the same id saves
            // its own call and removes the entry, so a third record starts a new pair. Rows
            // without a SessionId all share the key "".
            if (cache.Where(ci => ci.Key == GetItem(fields, "SessionId")).Count() > 0)
            {
                DatabaseWriter.Save(newCall);
                cache.Remove(GetItem(fields, "SessionId"));
            }
            else
            {
                cache.Add(GetItem(fields, "SessionId"), newCall);
            }
        }



        private void HandleHeader(string[] fields)
        {
            // A new header replaces the whole map. Two names that are equal once spaces are
            // removed make Add throw.
            _fieldIndexes = new Dictionary<string, int>();
            for (var i = 0; i < fields.Length; i++)
            {
                _fieldIndexes.Add(fields[i].Replace(" ", ""), i);
            }
        }

        /// <summary>
        /// ConnectTime and DisconnectTime are reformatted to "yyyy-MM-dd HH:mm:ss". Any failure,
        /// such as a null map, an unknown name, a short row or an unparsable date, yields "".
        /// </summary>
        private string GetItem(string[] fields, string fieldName)
        {
            try
            {
                if (fieldName == "ConnectTime" || fieldName == "DisconnectTime") {
                    return new DateTimeOffset(DateTime.Parse(fields[_fieldIndexes[fieldName]])).DateTime.ToString("yyyy-MM-dd HH:mm:ss");
                }
                return fields[_fieldIndexes[fieldName]];
            }
            catch { return ""; }
        }

        private static string ToSqlName(string name)
        {
            // Keeps only letters, digits and underscores; for example, "Call-ID" becomes "CallID".
            return new string(name.Where(c => char.IsLetterOrDigit(c) || c == '_').ToArray());
        }

        private void CreateTable()
        {
            string headers = allHeadersWithType.ToString();
            headers = headers.Replace("@", "");
            // The table is created only if it is absent, so an existing table keeps its columns
            // even when later headers differ. Every column is varchar(255).
            string commandStr = "IF NOT EXISTS (SELECT * FROM sys.Tables WHERE Name = N'" + tableName + "' AND type = N'U') CREATE TABLE " + tableName + "(" + headers + ")";
            using (SqlConnection sqlCnn = new SqlConnection(ConnectionString))
            {
                SqlCommand cmd = new SqlCommand(commandStr, sqlCnn);
                sqlCnn.Open();
                cmd.ExecuteNonQuery();
            }

        }

        /// <summary>
        /// Creates the table if needed, then drops and recreates the insert procedure with one
        /// varchar(255) parameter per header, in the map's key order. The drop and the create run
        /// as separate batches because CREATE PROCEDURE must start its own batch.
        /// </summary>
        private void CreateSP()
        {
            allHeaders = new StringBuilder();
            allHeadersWithAt = new StringBuilder();
            allHeadersWithType = new StringBuilder();
            var fields = _fieldIndexes.Keys.ToArray();
            for (int i = 0; i < fields.Length; i++)
            {
                string name = ToSqlName(fields[i]);
                allHeaders.Append(name);
                allHeadersWithAt.Append("@" + name);
                allHeadersWithType.Append("@" + name + " varchar(255)");

                if (i != fields.Length - 1)
                {
                    allHeaders.Append(", ");
                    allHeadersWithAt.Append(", ");
                    allHeadersWithType.Append(", ");
                }
            }

            CreateTable();
            StringBuilder sb = new StringBuilder();
            sb.Append(" IF EXISTS ( SELECT *  FROM   sysobjects WHERE  id = object_id(N'[dbo].[spInsertDataForASBCE]') and OBJECTPROPERTY(id, N'IsProcedure') = 1 )"
            + "BEGIN DROP PROCEDURE " + "spInsertDataForASBCE" + " END ");

            string procedure = "CREATE PROCEDURE [" + "spInsertDataForASBCE" + "] " + allHeadersWithType?.ToString()
                + " AS BEGIN SET NOCOUNT ON; INSERT INTO " + tableName + " (" + allHeaders?.ToString() + ") VALUES("
                + allHeadersWithAt?.ToString() + ") END";

            using (SqlConnection cn = new SqlConnection(ConnectionString))
            {
                using (SqlCommand cmd = new SqlCommand(sb.ToString(), cn))
                {
                    cn.Open();
                    cmd.CommandType = CommandType.Text;
                    cmd.ExecuteNonQuery();
                    cn.Close();
                }
                using (SqlCommand cmd = new SqlCommand(procedure.ToString(), cn))
                {
                    cn.Open();
                    cmd.CommandType = CommandType.Text;
                    cmd.ExecuteNonQuery();
                    cn.Close();
                }
            }
        }

        private void ExecuteSP(string[] fields)
        {
            // The procedure is rebuilt before every insert, so it always matches the most recent
            // header.
            CreateSP();
            var fieldNames = _fieldIndexes.Keys.ToArray();
            using (SqlConnection cn = new SqlConnection(ConnectionString))
            {
                using (SqlCommand cmd = new SqlCommand("spInsertDataForASBCE", cn))
                {
                    cmd.CommandType = System.Data.CommandType.StoredProcedure;
                    for (int i = 0; i < fieldNames.Length; i++)
                    {
                        // Parameter names go through the same ToSqlName as the procedure
                        // definition, so they match. Values come from GetItem, so missing fields
                        // are sent as "" and dates in reformatted form.
                        cmd.Parameters.AddWithValue("@" + ToSqlName(fieldNames[i]), GetItem(fields, fieldNames[i]));
                    }
                 
                    cn.Open();
                    cmd.ExecuteNonQuery();
                }
            }

        }

        private void SaveCallAndExtendedInfo(CallItem newCall , string[] fields)
        {
            DatabaseWriter.Save(newCall,
                         cn =>
                         {
                             
                             ExecuteSP(fields);

                         }
                     );
        }
    }
    /// <summary>
    /// The header names, with spaces removed, that HandleRow looks up as string literals.
    /// </summary>
    class ASBCFields
    {
        public const string fromUsername = "FromUsername";
        public const string fromDomain = "FromDomain";
        public const string toUsername = "ToUsername";
        public const string toDomain = "ToDomain";
        public const string sessionId = "SessionId";
        public const string duration = "Duration";
        public const string connecttime = "ConnectTime";
        public const string setuptime = "SetupTime";

    }
}
