/*
 * Parses call-detail rows from Siemens HiPath and HiCom PBXs in four text layouts and saves one
 * call per valid row. The first row GetRecordType recognizes fixes the layout in _cdrFormat for
 * all later rows; rows before it are only probed and dropped. Each layout has a validator and a
 * parser that read date, time, duration, ring time, route, local number and other number. The
 * parser then maps a status code to incoming, outgoing or transfer handling. The three HiPath
 * parsers share _recordsCache: a saved non-transfer call becomes its route's parent, and later
 * transfer rows on that route take its ID as ParentCallID.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using QuataRo.Tariscope.Parser;
using QuataRo.Tariscope.Common;
using QuataRo.Tariscope.DatabaseModel;

namespace QuataRo.Tariscope.Parser.Equipment
{
    public class ParserSiemensHiPath : ParserTextStream
    {
        private const string PBX_NAME = "Siemens HiPath/HiCom";

        /// <summary>
        /// Starts as Unknown; once set to a known layout it is never detected again, even after the
        /// equipment changes.
        /// </summary>
        private SiemensRecordType _cdrFormat;

        private const string OutgoingCall = "OTG";
        private const string IncomingCall = "INC";

        private enum SiemensRecordType
        {
            Unknown,
            HiCom130,
            HiPath3000,
            HiPath1100,
            HiPath3000Semicolon
        }
        
        /// <summary>
        /// Maps a route to the ID of the latest saved non-transfer call on that route. Transfer
        /// records later look up their parent here. The map is recreated only when the equipment
        /// changes, and ParseRow reads it without a null check.
        /// </summary>
        private Dictionary<string, long> _recordsCache;


        public ParserSiemensHiPath() { } 

        public ParserSiemensHiPath(string connectionString) : base(connectionString) { }

        public ParserSiemensHiPath(string connectionString, CallsController databaseWriter) : base(connectionString, databaseWriter) { } 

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
                case PbxParserFeature.DetailedChargeStatus:
                    return true;

                case (PbxParserFeature)PbxParserFeatureMore.OnlineParser:
                    return true;
            }

            return base.IsSupported(featureType);
        }

        public override string PBXName => PBX_NAME;

        /// <summary>
        /// Each equipment change starts with an empty route-to-parent map, so transfers after it
        /// cannot link to calls saved before it.
        /// </summary>
        protected override void OnEquipmentChanged()
        {
            base.OnEquipmentChanged();
            _recordsCache = new Dictionary<string, long>();
        }

        protected override void ParseRow(string row)
        {
            if (_cdrFormat == SiemensRecordType.Unknown)
                _cdrFormat = GetRecordType(row);

            switch (_cdrFormat)
            {
                case SiemensRecordType.HiCom130:
                    if (IsRecordValidHiCom130(row))
                        ParseRecordHiCom130(row);
                    break;
                case SiemensRecordType.HiPath3000:
                    if (IsRecordValidHiPath3000(row))
                        ParseRecordHiPath3000(row);
                    break;
                case SiemensRecordType.HiPath3000Semicolon:
                    if (IsRecordValidHiPath3000Semicolon(row))
                        ParseRecordHiPath3000Semicolon(row);
                    break;
                case SiemensRecordType.HiPath1100:
                    if (IsRecordValidHiPath1100(row))
                        ParseRecordHiPath1100(row);
                    break;
            }
        }

        /// <summary>
        /// HiCom 130 rows start with INC or OTG and have a dd/MM/yy date at index 5. The time check
        /// at index 21 covers the duration column, not the start time at index 13.
        /// </summary>
        private static bool IsRecordValidHiCom130(string record)
        {
            if (!record.StartsWith(IncomingCall) && !record.StartsWith(OutgoingCall))
                return false;
            if (!record.Substring(5, 8).IsLike("##/##/##"))
                return false;
            if (!record.Substring(21, 8).IsLike("##:##:##"))
                return false;
            return true;
        }

        /// <summary>
        /// HiPath 3000 rows have the date at 0, the start time at 8 and the duration at 30.
        /// </summary>
        private static bool IsRecordValidHiPath3000(string record)
        {
            if (!record.Substring(0, 8).IsLike("##.##.##"))
                return false;
            if (!record.Substring(8, 8).IsLike("##:##:##"))
                return false;
            if (!record.Substring(30, 8).IsLike("##:##:##"))
                return false;
            return true;
        }

        /// <summary>
        /// Only the first two semicolon fields are checked here, but ParseRecordHiPath3000Semicolon
        /// reads up to field 9, so a usable row needs ten fields.
        /// </summary>
        private static bool IsRecordValidHiPath3000Semicolon(string record)
        {
            if (record.Contains(';'))
            {
                string[] firstfields = record.Split(';');
                if (firstfields[0].IsLike("##.##.##") && firstfields[1].IsLike("##:##:##"))
                    return true;
            }
            return false;
        }

        /// <summary>
        /// HiPath 1100 rows have a separator after the date, which shifts the time to 9 and the
        /// duration to 39.
        /// </summary>
        private static bool IsRecordValidHiPath1100(string record)
        {
            if (!record.Substring(0, 8).IsLike("##.##.##"))
                return false;
            if (!record.Substring(9, 8).IsLike("##:##:##"))
                return false;
            if (!record.Substring(39, 8).IsLike("##:##:##"))
                return false;
            return true;
        }

        private void ParseRecordHiCom130(string record)
        {
            var newCall = DatabaseWriter.CreateCall();
            // Only an INC prefix makes the call incoming; any other prefix that passed validation
            // (OTG) is outgoing.
            newCall.CallDirection = record.Substring(0, 3) == IncomingCall ? CallDirection.Incoming : CallDirection.Outgoing;
            newCall.CallDateTime = DateTime.ParseExact(record.Substring(5, 8), "dd/MM/yy", System.Globalization.CultureInfo.InvariantCulture) + TimeSpan.Parse(record.Substring(13, 8));
            newCall.CallDurationSeconds = (int)TimeSpan.Parse(record.Substring(21, 8)).TotalSeconds;
            // The two-digit trunk at index 60 becomes the trunk leg on the outside end of the call
            // in both directions.
            var trunk = int.Parse(record.Substring(60, 2));
            var extension = record.Substring(35, 3);
            var dialnumber = record.Substring(38, 20).Trim();
            var ringTime = record.Substring(29, 5).Trim();
            if (!string.IsNullOrEmpty(ringTime))
            {
                // The "mm:ss" ring time is read as a time of day, so "01:30" gives 90 seconds.
                newCall.RingTimeSeconds = (int)DateTime.ParseExact(ringTime, "mm:ss", System.Globalization.CultureInfo.CurrentCulture).TimeOfDay.TotalSeconds;
            }
            switch (newCall.CallDirection)
            {
                case CallDirection.Incoming:
                    newCall.Originator = ParserCommon.FormatTrunkLeg(trunk);
                    newCall.Terminator = extension;
                    newCall.CLID = dialnumber;
                    break;
                case CallDirection.Outgoing:
                    newCall.Originator = extension;
                    newCall.Terminator = ParserCommon.FormatTrunkLeg(trunk);
                    newCall.Dialnumber = dialnumber;
                    break;

            }

            DatabaseWriter.Save(newCall);
        }
       
        private void ParseRecordHiPath3000(string record)
        {
            var newCall = DatabaseWriter.CreateCall();
            newCall.CallDateTime = DateTime.ParseExact(record.Substring(0, 8), "dd.MM.yy", System.Globalization.CultureInfo.InvariantCulture) + TimeSpan.Parse(record.Substring(8, 8));
            newCall.CallDurationSeconds = (int)TimeSpan.Parse(record.Substring(30, 8)).TotalSeconds;
            // The three-character route column becomes a trunk leg, which also keys _recordsCache.
            var route = ParserCommon.FormatTrunkLeg(int.Parse(record.Substring(16, 3).Trim()));
            var callerNumber = record.Substring(19, 6).Trim();
            var dialnumber = record.Substring(38, 25).Trim();
            var ringTime = record.Substring(25, 5).Trim();
            if (!string.IsNullOrEmpty(ringTime))
            {
                newCall.RingTimeSeconds = (int)DateTime.ParseExact(ringTime, "mm:ss", System.Globalization.CultureInfo.InvariantCulture).TimeOfDay.TotalSeconds;
            }

            // The two-character status at index 74 picks the handling: the listed incoming codes,
            // transfer codes 45 and 5 linked to the route's last parent, and the outgoing codes.
            // Any other status leaves direction and legs unset, yet the call is still saved and
            // cached as its route's parent.
            var trnast = record.Substring(74, 2).Trim();
            switch (trnast)
            {
                case "35":
                case "41":
                case "0":
                case "1":
                case "3":
                    ConfigureIncomingCall(newCall, callerNumber, dialnumber, route);
                    break;
                case "45":
                case "5":
                    TrySetParentCallId(newCall, route);
                    newCall.RecordType = RecordTypeEnum.Transfer;
                    ConfigureIncomingCall(newCall, callerNumber, dialnumber, route);
                    break;
                case "36":
                case "46":
                case "37":
                case "47":
                case "38":
                case "2":
                case "4":
                case "6":
                case "9":
                    ConfigureOutgoingCall(newCall, callerNumber, dialnumber, route);
                    break;
            }

            DatabaseWriter.Save(newCall);
            
            // Each parent record replaces the previous one on its route, so follow-on legs link to
            // the latest call.
            if (newCall.RecordType != RecordTypeEnum.Transfer)
            {
                _recordsCache[route] = newCall.ID;
            }

        }

        /// <summary>
        /// Uses the same status mapping as the fixed-width HiPath 3000 layout, read from semicolon
        /// fields. Field 0 is the date, 1 the time, 2 the route, 3 the caller number, 4 the ring
        /// time, 5 the duration, 6 the dialed number, 8 the status and 9 the AuthCode, copied
        /// untrimmed.
        /// </summary>
        private void ParseRecordHiPath3000Semicolon(string record)
        {
            var newCall = DatabaseWriter.CreateCall();
            var fields = record.Split(';');
            newCall.CallDateTime = DateTime.ParseExact(fields[0], "dd.MM.yy", System.Globalization.CultureInfo.InvariantCulture) + TimeSpan.Parse(fields[1]);
            newCall.CallDurationSeconds = (int)TimeSpan.Parse(fields[5]).TotalSeconds;
            var route = ParserCommon.FormatTrunkLeg(int.Parse(fields[2].Trim()));
            var callerNumber = fields[3].Trim();
            var dialnumber = fields[6].Trim();
            var ringTime = fields[4].Trim();
            if (!string.IsNullOrEmpty(ringTime))
            {
                newCall.RingTimeSeconds = (int)DateTime.ParseExact(ringTime, "mm:ss", System.Globalization.CultureInfo.InvariantCulture).TimeOfDay.TotalSeconds;
            }
            var trnast = fields[8].Trim();
            switch (trnast)
            {
                case "35":
                case "41":
                case "0":
                case "1":
                case "3":
                    ConfigureIncomingCall(newCall, callerNumber, dialnumber, route);
                    break;
                case "45":
                case "5":
                    TrySetParentCallId(newCall, route);
                    newCall.RecordType = RecordTypeEnum.Transfer;
                    ConfigureIncomingCall(newCall, callerNumber, dialnumber, route);
                    break;
                case "36":
                case "46":
                case "37":
                case "47":
                case "38":
                case "2":
                case "4":
                case "6":
                case "9":
                    ConfigureOutgoingCall(newCall, callerNumber, dialnumber, route);
                    break;
            }
            newCall.AuthCode = fields[9];

            DatabaseWriter.Save(newCall);
            // The cache is updated only after Save, so the ID stored for the route is the value
            // the call holds once saved.
            if (newCall.RecordType != RecordTypeEnum.Transfer)
            {
                _recordsCache[route] = newCall.ID;
            }
        }

        private void ParseRecordHiPath1100(string record)
        {
            var newCall = DatabaseWriter.CreateCall();
            newCall.CallDateTime = DateTime.ParseExact(record.Substring(0, 8), "dd.MM.yy", System.Globalization.CultureInfo.InvariantCulture) + TimeSpan.Parse(record.Substring(9, 8));
            newCall.CallDurationSeconds = (int)TimeSpan.Parse(record.Substring(39, 8)).TotalSeconds;
            // Route is the two-character column at index 18, the local number is at 21 and the
            // ring time at 33.
            var route = ParserCommon.FormatTrunkLeg(int.Parse(record.Substring(18, 2).Trim()));
            var callerNumber = record.Substring(21, 6).Trim();
            var dialnumber = record.Substring(48, 20).Trim();
            var ringTime = record.Substring(33, 5).Trim();
            if (!string.IsNullOrEmpty(ringTime))
            {
                newCall.RingTimeSeconds = (int)DateTime.ParseExact(ringTime, "mm:ss", System.Globalization.CultureInfo.InvariantCulture).TimeOfDay.TotalSeconds;
            }
            // Status at index 69: 1 and 7 are incoming, 5 is an incoming transfer, 6 is outgoing
            // and linked to the route's parent, and 2 and 8 are outgoing. Status 6 does not set
            // RecordTypeEnum.Transfer here.
            var trnast = record.Substring(69, 1).Trim();
            switch (trnast)
            {
                case "1":
                case "7":
                    ConfigureIncomingCall(newCall, callerNumber, dialnumber, route);
                    break;
                case "5":
                    TrySetParentCallId(newCall, route);
                    newCall.RecordType = RecordTypeEnum.Transfer;
                    ConfigureIncomingCall(newCall, callerNumber, dialnumber, route);
                    break;
                case "6":
                    TrySetParentCallId(newCall, route);
                    ConfigureOutgoingCall(newCall, callerNumber, dialnumber, route);
                    break;
                case "2":
                case "8":
                    ConfigureOutgoingCall(newCall, callerNumber, dialnumber, route);
                    break;
            }

            DatabaseWriter.Save(newCall);

            if (newCall.RecordType != RecordTypeEnum.Transfer)
            {
                _recordsCache[route] = newCall.ID;
            }
        }

        /// <summary>
        /// Incoming calls run from the route to the local number, and the other party's number is
        /// stored as CLID.
        /// </summary>
        private static void ConfigureIncomingCall(CallItem newCall, string callerNumber, string dialnumber, string route)
        {
            newCall.CallDirection = CallDirection.Incoming;
            newCall.Originator = route;
            newCall.Terminator = callerNumber;
            newCall.CLID = dialnumber;
        }

        /// <summary>
        /// Outgoing calls run from the local number to the route, and the other party's number is
        /// stored as Dialnumber.
        /// </summary>
        private static void ConfigureOutgoingCall(CallItem newCall, string callerNumber, string dialnumber, string route)
        {
            newCall.CallDirection = CallDirection.Outgoing;
            newCall.Originator = callerNumber;
            newCall.Terminator = route;
            newCall.Dialnumber = dialnumber;
        }

        /// <summary>
        /// Leaves ParentCallID unchanged when no parent is cached for the route, such as the first
        /// transfer after an equipment change.
        /// </summary>
        private void TrySetParentCallId(CallItem newCall, string route)
        {
            if (_recordsCache.TryGetValue(route, out long parentCallId))
            {
                newCall.ParentCallID = parentCallId;
            }
        }

        /// <summary>
        /// Tests layouts in a fixed order: semicolon format first, then an INC or OTG prefix, then
        /// a time at index 8 (HiPath 3000) before index 9 (HiPath 1100). A HiPath 1100 row has a
        /// separator at index 8, so its time matches only the second test.
        /// </summary>
        private static SiemensRecordType GetRecordType(string record)
        {
            if (record.Contains(';'))
            {
                string[] firstfields = record.Split(';');
                if (firstfields[0].IsLike("##.##.##") && firstfields[1].IsLike("##:##:##"))
                    return SiemensRecordType.HiPath3000Semicolon;
            }
            if (record.StartsWith(IncomingCall))
                return SiemensRecordType.HiCom130;
            if (record.StartsWith(OutgoingCall))
                return SiemensRecordType.HiCom130;
            if (record.Substring(8, 8).IsLike("##:##:##"))
                return SiemensRecordType.HiPath3000;
            if (record.Substring(9, 8).IsLike("##:##:##"))
                return SiemensRecordType.HiPath1100;
            return SiemensRecordType.Unknown;
        }
    }
}
