/*
 * Sends 3CX Phone System CDR rows to a version-specific parser. OnEquipmentChanged loads the CDR
 * field layout and falls back to a built-in field order when none is configured. It then builds
 * the V14 and V12 parsers, which share that layout and the database writer. ParseRow gives each
 * row to the first parser that accepts it, V14 before V12, so ParseRow must not be called before
 * an equipment change.
 */
using System;
using System.Collections.Generic;
using Microsoft.Data.SqlClient;
using QuataRo.Tariscope.Common;
using QuataRo.Shared.Logger;

namespace QuataRo.Tariscope.Parser.Tx3cx
{
    public class Parser3CX : ParserTextStream
    {
        public override string PBXName { get; } = "3CX Phone System";
        private TCXConfiguration _cdrFormat;
        private string _forceYear = null;
        private Parser3cxV14 _parser3cxV14 = null;
        private Parser3cxV12 _parser3cxV12 = null;
        /// <summary>
        /// The field order assumed when the stored configuration lists no fields.
        /// </summary>
        private List<TcxCdrFieldType> _defaultFields { get; set; } = new List<TcxCdrFieldType>() {
           TcxCdrFieldType.HistoryId,
           TcxCdrFieldType.CallId,
           TcxCdrFieldType.Duration,
           TcxCdrFieldType.TimeStart,
           TcxCdrFieldType.TimeAnswered,
           TcxCdrFieldType.TimeEnd,
           TcxCdrFieldType.ReasonTerminated,
           TcxCdrFieldType.FromNo,
           TcxCdrFieldType.ToNo,
           TcxCdrFieldType.FromDn,
           TcxCdrFieldType.ToDn,
           TcxCdrFieldType.DialNo,
           TcxCdrFieldType.ReasonChanged,
           TcxCdrFieldType.FinalNumber,
           TcxCdrFieldType.FinalDn,
           TcxCdrFieldType.BillCode,
           TcxCdrFieldType.BillRate,
           TcxCdrFieldType.BillCost,
           TcxCdrFieldType.BillName,
           TcxCdrFieldType.Chain };

        public Parser3CX() { }
        public Parser3CX(string ConnectionString) : base(ConnectionString) { }
        public Parser3CX(string ConnectionString, CallsController DatabaseWriter) : base(ConnectionString, DatabaseWriter) { }

        /// <summary>
        /// Only the listed features are reported as supported; everything else returns false
        /// without asking the base class.
        /// </summary>
        public override bool IsSupported(PbxParserFeature featureType)
        {
            switch (featureType)
            {
                case PbxParserFeature.SearchByCallId:
                case PbxParserFeature.SearchByAgent:
                case PbxParserFeature.AgentSessionLogin:
                case PbxParserFeature.AgentMakeCall:
                case PbxParserFeature.AgentMakeCallQueue:
                case PbxParserFeature.ExternalInboundCall:
                    return true;
                default:
                    break;
            }

            return false;
        }

        protected override void OnEquipmentChanged()
        {
            base.OnEquipmentChanged();

            // The passed configuration starts with empty strings for the recordings path and the
            // auth-code pattern.
            _cdrFormat = ReadCdrFormat(new TCXConfiguration() { VoiceRecordingsPath = string.Empty, AuthCodePattern = string.Empty});
            if (_cdrFormat.Fields.Count == 0)
            {
                _cdrFormat.Fields = _defaultFields;
            }
            // Recreated on every equipment change so that both pick up the new layout and writer.
            _parser3cxV14 = new Parser3cxV14(_cdrFormat, DatabaseWriter);
            _parser3cxV12 = new Parser3cxV12(_cdrFormat, DatabaseWriter);
        }

        public override object CustomCommand(string[] parameters)
        {
            // SETYEAR and PLAYCALL need a second parameter. SETYEAR stores it, and PLAYCALL with a
            // blank value returns an empty string; otherwise both continue to the base command.
            switch (parameters[0])
            {
                case "EQUIPMENT":
                    return "3CX Phone System v.6 - v.20";
                case "PREFERREDSOURCE":
                    return "TCP Client";
                case "SETYEAR":
                    _forceYear = parameters[1];
                    Logger.Debug("Force year:" + _forceYear);
                    break;
                case "PLAYCALL":
                    if (String.IsNullOrEmpty(parameters[1].Trim()))
                    {
                        return String.Empty;
                    }
                    break;
            }

            return base.CustomCommand(parameters);
        }

        protected override void ParseRow(string row)
        {
            // V14 is checked first, so a row valid for both formats is parsed as V14; a row
            // neither accepts is dropped without logging.
            if (_parser3cxV14.IsValidRow(row))
            {
                _parser3cxV14.ParseRow(row);
                return;
            }

            if (_parser3cxV12.IsValidRow(row))
            {
                _parser3cxV12.ParseRow(row);
                return;
            }
        }
    }
}
