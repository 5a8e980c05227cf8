/*
 * Reads Cisco PGW 2200 binary call data from a byte buffer that ParserBinaryBuffered fills, and
 * turns each end-of-call record into a saved CallItem. ReadBufferedRecords pins a copy of the
 * buffer and walks it record by record. Each record starts with a 4-byte RecordHeader holding a
 * tag and a length. Each end-of-call body goes to ParseCall, and other record types are only
 * logged. ParseCall walks the same header layout inside the body, ReadNextCallField stores the
 * fields it knows in a tag-keyed dictionary, and GetCallItem maps that dictionary onto parties,
 * timings and a release reason before DatabaseWriter.Save. Bytes of a trailing incomplete record
 * stay in _internalBuffer for the next pass.
 */
using IntPtrExtensions;
using QuataRo.Shared.Extensions;
using QuataRo.Shared.Logger;
using QuataRo.Tariscope.Common;
using QuataRo.Tariscope.Parser;
using System;
using System.Collections.Generic;
using System.Data.Common;
using System.Runtime.InteropServices;
using System.Text;

namespace QuataRo.Tariscope.Parser.Equipment2
{
    /// <summary>
    /// Every call this parser produces is marked as transit; no direction is read from the record
    /// data.
    /// </summary>
    public class ParserCiscoPGW : ParserBinaryBuffered
    {
        #region Constants

        /// <summary>
        /// Returned both by PBXName and by the EQUIPMENT custom command, so the two always match.
        /// </summary>
        private const string PBX_NAME = "Cisco PGW 2200";

        #endregion

        #region Fields

        // There are 2 types of records in Cisco CDR. RecordHeaders which are followed by fields
        private readonly int _recordHeaderLength = Marshal.SizeOf(typeof(RecordHeader));

        #endregion

        #region Constructor(s)

        public ParserCiscoPGW() : base()
        {
        }

        public ParserCiscoPGW(string connectionString) : base(connectionString)
        {
        }

        /// <summary>
        /// DatabaseWriter, used below to create and save calls, is inherited from the base class
        /// that receives this writer.
        /// </summary>
        public ParserCiscoPGW(string connectionString, CallsController databaseWriter)
            : base(connectionString, databaseWriter)
        {
        }

        #endregion

        #region IParser implementation

        /// <summary>
        /// Answers the EQUIPMENT and PREFERREDSOURCE queries itself and leaves every other command
        /// to the base class; parameters must hold at least one element, because parameters[0] is
        /// read without a check.
        /// </summary>
        public override object CustomCommand(string[] parameters)
        {
            switch (parameters[0])
            {
                case "EQUIPMENT":
                    return PBX_NAME;

                case "PREFERREDSOURCE":
                    return "TCP";

                default:
                    return base.CustomCommand(parameters);
            }
        }

        /// <summary>
        /// Declares binary CDR input and both TCP modes as supported; any other feature is decided
        /// by the base class.
        /// </summary>
        public override bool IsSupported(PbxParserFeature featureType)
        {
            switch (featureType)
            {
                case PbxParserFeature.BinaryCdr:
                    return true;

                case PbxParserFeature.CanProcessTcp:
                    return true;

                case PbxParserFeature.CanProcessTcpClient:
                    return true;

                default:
                    return base.IsSupported(featureType);
            }
        }

        public override string PBXName => PBX_NAME;

        #endregion

        #region ParserBinaryBuffered implementation

        /// <summary>
        /// Consumes as many complete records as the buffer holds and removes their bytes, leaving
        /// any partial record for the next call. Take a 30-byte buffer whose first header gives
        /// length 20: the body fits (30 - 0 - 4 = 26 &gt;= 20) and the pointer moves to 24. If the
        /// next header, at 24, gives length 10, the check 30 - 24 - 4 = 2 &lt; 10 stops the loop,
        /// so 24 bytes are cut and 6 remain.
        /// </summary>
        protected override void ReadBufferedRecords()
        {
            // Fewer bytes than one header means nothing can be read yet, so the buffer is left
            // untouched.
            if (_internalBuffer.Count < _recordHeaderLength)
            {
                return;
            }

            GCHandle handle = default(GCHandle);

            try
            {
                // The copy is pinned so that the raw pointer walk below stays valid while it runs;
                // the handle is released in the finally block even when parsing throws.
                byte[] source = _internalBuffer.ToArray();
                handle = GCHandle.Alloc(source, GCHandleType.Pinned);
                IntPtr startPtr = handle.AddrOfPinnedObject();
                IntPtr sourcePtr = startPtr;
                // endSourcePtr points one past the last byte, and every bound below is measured
                // against it.
                IntPtr endSourcePtr = startPtr.Increment(source.Length);

                // A new record is only started while more than a header's worth of bytes lies
                // ahead of the pointer.
                while (sourcePtr.ToInt64() < endSourcePtr.ToInt64() - _recordHeaderLength)
                {
                    RecordHeader recordHeader = sourcePtr.ElementAt<RecordHeader>();
                    // Header values go through reverseByteOrder before use, both this length and
                    // the tag read below.
                    ushort recordLength = AddressHelpers.reverseByteOrder(recordHeader.Length);

                    // Compares the bytes after this header with the body length it announces. When
                    // the body is incomplete the loop stops with sourcePtr still at the header, so
                    // the truncation keeps both the header and the partial body.
                    if (endSourcePtr.ToInt64() - sourcePtr.ToInt64() - _recordHeaderLength < recordLength)
                    {   // not enough (partial) data - end
                        break;
                    }

                    Logger.Debug("Record length is: {0}", recordLength);

                    // The announced length counts only the body, so the header is skipped here and
                    // the body is skipped by recordLength at the end of the loop.
                    sourcePtr = sourcePtr.Increment<RecordHeader>();
                    CdbTag recordType = (CdbTag)AddressHelpers.reverseByteOrder((ushort)recordHeader.RecordType);

                    // Only end-of-call records produce a call; any other tag, including the
                    // remaining CdbTag values, is logged and stepped over by its length.
                    if (recordType == CdbTag.EndOfCall)
                    {
                        ParseCall(sourcePtr, recordLength);
                    }
                    else
                    {
                        Logger.Debug("Got record type (CDB tag) : {0}", recordType);
                    }

                    sourcePtr = sourcePtr.Increment(recordLength);
                }

                // The offset reached equals the number of consumed bytes: the end of the last
                // complete record, or 0 if none was complete.
                TruncateBuffer(sourcePtr.ToInt64() - startPtr.ToInt64());
            }
            finally
            {
                handle.Free();
            }
        }

        /// <summary>
        /// Drops the first toPosition bytes of _internalBuffer. Removal is skipped if the offset
        /// lies beyond the buffer's current length, and toPosition is cast to int for RemoveRange.
        /// </summary>
        private void TruncateBuffer(long toPosition)
        {
            Logger.Debug("Buffer length left: {0}, cut to position: {1}", (long)_internalBuffer.Count, toPosition);
            if (_internalBuffer.Count >= toPosition)
            {   // we have not messed up the position after processing
                _internalBuffer.RemoveRange(0, (int)toPosition);
            }
        }

        /// <summary>
        /// Reads the fields of one end-of-call body of recordLength bytes and saves one call from
        /// them. Each field has its own 4-byte header. Parsing stops at the first field that is cut
        /// off or shorter than its fixed size, and the call is still saved from the fields read up
        /// to that point. A body of length 0 saves a call built only from defaults.
        /// </summary>
        private void ParseCall(IntPtr startCallBlockPtr, int recordLength)
        {
            IntPtr sourcePtr = startCallBlockPtr;
            long recordBytesLeft = recordLength;
            Dictionary<CiscoCdeTag, object> callFields = new Dictionary<CiscoCdeTag, object>();

            while (recordBytesLeft > 0)
            {
                if (recordBytesLeft < _recordHeaderLength)
                {   // remaining bytes cannot hold a field header
                    break;
                }

                RecordHeader fieldHeader = sourcePtr.ElementAt<RecordHeader>();
                ushort fieldLength = AddressHelpers.reverseByteOrder(fieldHeader.Length);
                CiscoCdeTag fieldType = (CiscoCdeTag)AddressHelpers.reverseByteOrder((ushort)fieldHeader.RecordType);
                // The second test keeps fixed-size reads inside their field: for example, a
                // ReasonCode_2 field announcing length 1 stops parsing instead of being read as a
                // 2-byte value.
                if (recordBytesLeft - _recordHeaderLength < fieldLength
                    || fieldLength < RequiredFieldLength(fieldType))
                {   // field does not fit into the call record
                    break;
                }

                // The bytes left are recomputed from the record start rather than decremented.
                // With recordLength 20, a first field of 4 + 2 bytes leaves 14, and a second field
                // of 4 + 4 bytes leaves 6.
                sourcePtr = ReadNextCallField(sourcePtr, callFields);
                long bytesRead = sourcePtr.ToInt64() - startCallBlockPtr.ToInt64();
                recordBytesLeft = recordLength - bytesRead;   // bytes with the full call record
            }

            CallItem newCall = GetCallItem(callFields);
            DatabaseWriter.Save(newCall);
        }

        /// <summary>
        /// Fills the call in a fixed order: timings, then parties, then release reason. Each step
        /// reads the shared field dictionary, writes its own CallItem properties and falls back to
        /// a default wherever a field is missing.
        /// </summary>
        private CallItem GetCallItem(IDictionary<CiscoCdeTag, object> fields)
        {
            CallItem newCall = DatabaseWriter.CreateCall();
            newCall.CallDirection = CallDirection.Transit;
            UpdateCallTimings(newCall, fields);
            UpdateCallParties(fields, newCall);
            UpdateTerminateReason(newCall, fields);
            return newCall;
        }

        /// <summary>
        /// Missing trunk group or member numbers default to 0 before formatting, and missing text
        /// fields become empty strings. CLID comes from the charged number and DNIS from the route
        /// name, not from the calling or dialled number tags.
        /// </summary>
        private static void UpdateCallParties(IDictionary<CiscoCdeTag, object> fields, CallItem newCall)
        {
            int originatorTrunkGroup = GetFieldOrDefault(fields, CiscoCdeTag.OriginatingTrunkGroup, 0);
            int originatorMember = GetFieldOrDefault(fields, CiscoCdeTag.OriginatingMember, 0);
            int terminatorTrunkGroup = GetFieldOrDefault(fields, CiscoCdeTag.TerminatingTrunkGroup, 0);
            int terminatorMember = GetFieldOrDefault(fields, CiscoCdeTag.TerminatingMember, 0);
            newCall.Originator = ParserCommon.FormatTrunkLeg(originatorTrunkGroup, originatorMember);
            newCall.Terminator = ParserCommon.FormatTrunkLeg(terminatorTrunkGroup, terminatorMember);
            newCall.OriginatorAux = GetFieldOrDefault(fields, CiscoCdeTag.OriginatingRemoteSIPHost, string.Empty);
            newCall.TerminatorAux = GetFieldOrDefault(fields, CiscoCdeTag.TerminatingRemoteSIPHost, string.Empty);

            newCall.Dialnumber = GetFieldOrDefault(fields, CiscoCdeTag.CalledNumber, string.Empty);
            newCall.CLID = GetFieldOrDefault(fields, CiscoCdeTag.ChargedNumber, string.Empty);
            newCall.DNIS = GetFieldOrDefault(fields, CiscoCdeTag.RouteName, string.Empty);
        }

        private static void UpdateTerminateReason(CallItem newCall, IDictionary<CiscoCdeTag, object> fields)
        {
            // Without a ReasonCode_2 field the code is 16. Only the low seven bits become the
            // TerminateReason, so 0x90 (144) maps to 16, while 0x05 stays 5.
            int releaseCode = GetFieldOrDefault(fields, CiscoCdeTag.ReasonCode_2, 16);
            newCall.TerminateReason = (EnumTerminateReason)(releaseCode & 0x7F);
        }

        /// <summary>
        /// DateTime.MinValue marks a missing stamp throughout. Start is the answer time, else the
        /// CDB time. End is the first release time, else the CDB time. The ring-time reference is
        /// the ACM-sent time, else the IAM-received time.
        /// </summary>
        private static void UpdateCallTimings(CallItem newCall, IDictionary<CiscoCdeTag, object> fields)
        {
            DateTime answerTimePoint = GetFieldOrDefault(fields, CiscoCdeTag.ANMTimepointReceived_ms, DateTime.MinValue);
            DateTime initTimepoint = GetFieldOrDefault(fields, CiscoCdeTag.ACMTimepointSent_ms, DateTime.MinValue);
            DateTime cdbTimepoint = GetFieldOrDefault(fields, CiscoCdeTag.CDBTimepoint, DateTime.MinValue);
            DateTime releaseTimepoint = GetFieldOrDefault(fields, CiscoCdeTag.FirstRELTimepoint_ms, DateTime.MinValue);
            DateTime iamTimepoint = GetFieldOrDefault(fields, CiscoCdeTag.IAMTimepointReceived_ms, DateTime.MinValue);

            DateTime startTimepoint = (answerTimePoint != DateTime.MinValue) ? answerTimePoint : cdbTimepoint;
            DateTime endTimepoint = (releaseTimepoint != DateTime.MinValue) ? releaseTimepoint : cdbTimepoint;
            DateTime initTimepointAbs = (initTimepoint != DateTime.MinValue) ? initTimepoint : iamTimepoint;

            // Ring time runs from the ACM sent time (falling back to the IAM received time) up to
            // the chosen start. For example, ACM at 10:00:02 and answer at 10:00:12 give 10
            // seconds. If neither stamp is present, ring time is left unset.
            if (initTimepointAbs != DateTime.MinValue)
            {
                UpdateRingTime(newCall, startTimepoint, initTimepointAbs);
            }

            if (answerTimePoint != DateTime.MinValue)
            {
                // Duration is truncated to whole seconds: an answer at 10:00:12 and a release at
                // 10:01:42.9 give 90. Without a release stamp, the CDB time serves as the end.
                newCall.CallDurationSeconds = (int)(endTimepoint - startTimepoint).TotalSeconds;
                newCall.CallDateTime = answerTimePoint;
            }
            else
            {   // call was not answered
                // This branch does not set CallDurationSeconds; only the record type and the call
                // time are written.
                newCall.RecordType = RecordTypeEnum.NotAnswered;
                newCall.CallDateTime = cdbTimepoint;  // there is no answered timepoint, hence no start time
            }
        }

        /// <summary>
        /// For an unanswered call the caller passes the CDB time as the first argument, so ring
        /// time then runs up to the CDB stamp. The result is negative when the reference stamp is
        /// later than the first argument.
        /// </summary>
        private static void UpdateRingTime(CallItem newCall, DateTime answerTimePoint, DateTime initTimepoint)
        {
            newCall.RingTimeSeconds = (int)(answerTimePoint - initTimepoint).TotalSeconds;
        }

        /// <summary>
        /// Returns the stored value cast to T, or defaultValue when the tag was not read. T must
        /// match the stored type: ReadNextCallField stores int for the 16-bit fields, string for
        /// text fields and the GetDateFromUnix result for timepoints. A mismatch makes the cast
        /// throw InvalidCastException.
        /// </summary>
        private static T GetFieldOrDefault<T>(IDictionary<CiscoCdeTag, object> fields, CiscoCdeTag field, T defaultValue)
        {
            object value;
            if (fields.TryGetValue(field, out value))
            {
                return (T)value;
            }

            return defaultValue;
        }

        /// <summary>
        /// Gives the minimum body length for tags read as fixed-size numbers: 4 bytes for the
        /// 32-bit timepoints and 2 for the 16-bit trunk, member and reason values. Text tags and
        /// unhandled tags return 0, so they accept any length, including 0.
        /// </summary>
        private static int RequiredFieldLength(CiscoCdeTag fieldType)
        {
            switch (fieldType)
            {
                case CiscoCdeTag.CDBTimepoint:
                case CiscoCdeTag.FirstRELTimepoint_ms:
                case CiscoCdeTag.IAMTimepointReceived_ms:
                case CiscoCdeTag.ACMTimepointSent_ms:
                case CiscoCdeTag.ANMTimepointReceived_ms:
                    return 4;

                case CiscoCdeTag.OriginatingTrunkGroup:
                case CiscoCdeTag.OriginatingMember:
                case CiscoCdeTag.TerminatingTrunkGroup:
                case CiscoCdeTag.TerminatingMember:
                case CiscoCdeTag.ReasonCode_2:
                    return 2;

                default:
                    return 0;
            }
        }

        /// <summary>
        /// Stores the value of one field if its tag is handled, and returns a pointer to the next
        /// field header; unhandled tags are only stepped over. Dictionary.Add throws
        /// ArgumentException if a handled tag occurs twice in one call record. That exception
        /// leaves ReadBufferedRecords before the buffer is truncated.
        /// </summary>
        private static IntPtr ReadNextCallField(IntPtr fieldPositionPtr, IDictionary<CiscoCdeTag, object> fields)
        {
            // all fields are preceeded by the record header
            RecordHeader fieldHeader = fieldPositionPtr.ElementAt<RecordHeader>();
            // The value starts right after the header; ParseCall has already checked that
            // fieldLength bytes are available from here.
            fieldPositionPtr = fieldPositionPtr.Increment<RecordHeader>();

            ushort fieldLength = AddressHelpers.reverseByteOrder(fieldHeader.Length);
            CiscoCdeTag fieldType = (CiscoCdeTag)AddressHelpers.reverseByteOrder((ushort)fieldHeader.RecordType);
            switch (fieldType)
            {
                case CiscoCdeTag.CDBTimepoint:
                    // Timepoints are read as 32-bit values and converted by GetDateFromUnix; any
                    // bytes beyond the first four are skipped by the final increment.
                    uint cdbPointValue = fieldPositionPtr.ReadUInt32(4);
                    fields.Add(CiscoCdeTag.CDBTimepoint, ParserCommon.GetDateFromUnix(cdbPointValue));
                    break;

                case CiscoCdeTag.FirstRELTimepoint_ms:
                    uint releasePointValue = fieldPositionPtr.ReadUInt32(4);
                    fields.Add(CiscoCdeTag.FirstRELTimepoint_ms, ParserCommon.GetDateFromUnix(releasePointValue));
                    break;

                case CiscoCdeTag.IAMTimepointReceived_ms:
                    uint iamPointValue = fieldPositionPtr.ReadUInt32(4);
                    fields.Add(CiscoCdeTag.IAMTimepointReceived_ms, ParserCommon.GetDateFromUnix(iamPointValue));
                    break;

                case CiscoCdeTag.ACMTimepointSent_ms:
                    uint acmPointValue = fieldPositionPtr.ReadUInt32(4);
                    fields.Add(CiscoCdeTag.ACMTimepointSent_ms, ParserCommon.GetDateFromUnix(acmPointValue));
                    break;

                case CiscoCdeTag.ANMTimepointReceived_ms:
                    uint anmPointValue = fieldPositionPtr.ReadUInt32(4);
                    fields.Add(CiscoCdeTag.ANMTimepointReceived_ms, ParserCommon.GetDateFromUnix(anmPointValue));
                    break;

                case CiscoCdeTag.OriginatingTrunkGroup:
                    // The 16-bit values are widened to int, so GetFieldOrDefault with an int
                    // default can unbox them.
                    ushort value = fieldPositionPtr.ReadUInt16(2);
                    fields.Add(CiscoCdeTag.OriginatingTrunkGroup, (int)value);
                    break;

                case CiscoCdeTag.OriginatingMember:
                    value = fieldPositionPtr.ReadUInt16(2);
                    fields.Add(CiscoCdeTag.OriginatingMember, (int)value);
                    break;

                case CiscoCdeTag.ChargedNumber:
                    // Text fields take all fieldLength bytes and decode them with
                    // Encoding.Default, so a zero-length field is stored as an empty string.
                    byte[] chargedNumber = fieldPositionPtr.ReadBytes(fieldLength);
                    fields.Add(CiscoCdeTag.ChargedNumber, Encoding.Default.GetString(chargedNumber));
                    break;

                case CiscoCdeTag.CalledNumber:
                    byte[] calledNumber = fieldPositionPtr.ReadBytes(fieldLength);
                    fields.Add(CiscoCdeTag.CalledNumber, Encoding.Default.GetString(calledNumber));
                    break;

                case CiscoCdeTag.TerminatingTrunkGroup:
                    value = fieldPositionPtr.ReadUInt16(2);
                    fields.Add(CiscoCdeTag.TerminatingTrunkGroup, (int)value);
                    break;

                case CiscoCdeTag.TerminatingMember:
                    value = fieldPositionPtr.ReadUInt16(2);
                    fields.Add(CiscoCdeTag.TerminatingMember, (int)value);
                    break;

                case CiscoCdeTag.ReasonCode_2:
                    value = fieldPositionPtr.ReadUInt16(2);
                    fields.Add(CiscoCdeTag.ReasonCode_2, (int)value);
                    break;

                case CiscoCdeTag.OriginatingRemoteSIPHost:
                    byte[] remoteSipHostOriginator = fieldPositionPtr.ReadBytes(fieldLength);
                    fields.Add(CiscoCdeTag.OriginatingRemoteSIPHost, Encoding.Default.GetString(remoteSipHostOriginator));
                    break;

                case CiscoCdeTag.TerminatingRemoteSIPHost:
                    byte[] remoteSipHostTerminator = fieldPositionPtr.ReadBytes(fieldLength);
                    fields.Add(CiscoCdeTag.TerminatingRemoteSIPHost, Encoding.Default.GetString(remoteSipHostTerminator));
                    break;

                case CiscoCdeTag.RouteName:
                    byte[] trunkRouteName = fieldPositionPtr.ReadBytes(fieldLength);
                    fields.Add(CiscoCdeTag.RouteName, Encoding.Default.GetString(trunkRouteName));
                    break;
            }
            // Advancing by the announced length rather than by the bytes read keeps the walk
            // aligned on the next field header.
            return fieldPositionPtr.Increment((int)fieldLength);
        }

        #endregion

        /// <summary>
        /// Record-level tags taken from the outer header; only EndOfCall is acted on.
        /// </summary>
        private enum CdbTag : ushort
        {
            FileHeader = 1090,
            FileFooter = 1100,
            AbortedAttempt = 1030,
            EndOfCall = 1110
        }

        /// <summary>
        /// Field tags matched against the field headers inside an end-of-call body. Only the tags
        /// handled in ReadNextCallField are stored. A tag value not listed here still casts without
        /// error and is skipped.
        /// </summary>
        private enum CiscoCdeTag : ushort
        {
            CallingPartyCategory = 2000,
            UserServiceInformation = 2001,
            OriginatingLineInformation = 2002,
            CallingNumberNatureOfAddress = 2003,
            ChargedNumberNatureOfAddress = 2004,
            DialedNumberNatureOfAddress = 2005,
            LRNNatureofAddress = 2006,
            CalledNumberNatureOfAddress = 2007,
            ReasonCode = 2008,
            ForwardCallIndicatorsReceived = 2009,
            ForwardCallIndicatorsSent = 2010,
            NatureOfConnectionIndicatorsReceived = 2011,
            NatureOfConnectionIndicatorsSent = 2012,
            TransitNetworkSelection = 2013,
            CarrierIdentificationParameter = 2014,
            CarrierSelectionParameter = 2015,
            JurisdictionInformationParameter = 2016,
            RedirectingNumberNOA = 2017,
            EgressCallingNumberNOA = 2018,
            EgressRedirectingNumberNOA = 2019,
            EgressOriginalCalledNumberNOA = 2020,

            CallingPartyCategory_2 = 3000,
            UserServiceInformation_2 = 3001,
            CallingNumberNatureOfAddress_2 = 3003,
            DialedNumberNatureOfAddress_2 = 3005,
            LRNNatureOfAddress = 3006,
            CalledNumberNatureOfAddress_2 = 3007,
            ReasonCode_2 = 3008,
            ForwardCallIndicatorsReceived_2 = 3009,
            ForwardCallIndicatorsSent_2 = 3010,
            NatureOfConnectionIndicatorsReceived_2 = 3011,
            NatureOfConnectionIndicatorsSent_2 = 3012,
            TransitNetworkSelection_2 = 3013,
            RedirectingNumberNOA_2 = 3017,
            EgressCallingNumberNOA_2 = 3018,
            EgressRedirectingNumberNOA_2 = 3019,
            EgressOriginalCalledNumberNOA_2 = 3020,

            CDBVersion = 4000,
            CDBTimepoint = 4001,
            CallReferenceID = 4002,
            IAMTimepoint = 4003,
            ACMTimepoint = 4004,
            ANMTimepoint = 4005,
            RELTimepoint = 4006,
            CrashTimepoint = 4007,
            OriginatingTrunkGroup = 4008,
            OriginatingMember = 4009,
            CallingNumber = 4010,
            ChargedNumber = 4011,
            DialedNumber = 4012,
            LRNNumber = 4013,
            CalledNumber = 4014,
            TerminatingTrunkGroup = 4015,
            TerminatingMember = 4016,
            MaintTrunkGroup = 4017,
            MaintCircuitMember = 4018,
            GlareEncountered = 4019,
            RLCReleaseTimepoint = 4020,
            LastSAMTimepoint_Second = 4021,
            LastSAMTimepoint_MilliSecond = 4022,
            FirstReleaseSource = 4028,
            LNPDip = 4029,
            TotalMeterPulses = 4030,
            MaintType = 4032,
            MaintReason = 4033,
            IngressOriginatingPointCode = 4034,
            IngressDestinationPointCode = 4035,
            EgressOriginatingPointCode = 4036,
            EgressDestinationPointCode = 4037,
            IngressMediaGatewayID = 4038,
            EgressMediaGatewayID = 4039,
            TCAPTransactionIdentification = 4040,
            TransactionStartTime = 4041,
            TransactionEndTime = 4042,
            TCAPDatabaseIdentification = 4043,
            AnnouncementIdentification = 4044,
            IngressGatewayPacketInfo = 4046,
            EgressGatewayPacketInfo = 4047,
            DirectionalFlag = 4048,
            ServiceLogicID = 4049,
            AMALineNumber = 4050,
            InboundTrunkProfile = 4051,
            OriginatingGatewayPrimarySelect = 4052,
            TerminatingGatewayPrimarySelect = 4053,
            EgressDomainProfile = 4054,
            CallPolicy = 4055,
            SIPTerminatingCallID = 4056,
            EgressTrunkProfile = 4057,
            IngressDomainProfile = 4058,
            DisplayName = 4059,
            RedirectingNumber = 4060,
            TariffRate = 4061,
            ScaleFactor = 4062,
            TestLineIndicator = 4063,
            RedirectionNumber = 4065,
            IngressSigPathID = 4066,
            IngressSpanID = 4067,
            IngressBearChanID = 4068,
            IngressProtocolID = 4069,
            EgressSigPathID = 4070,
            EgressSpanID = 4071,
            EgressBearChanID = 4072,
            EgressProtocolID = 4073,
            MaintenanceSigPathID = 4074,
            MaintenanceSpanID = 4075,
            MaintenanceBearChanID = 4076,
            MaintenanceCircuitsCount = 4077,
            ChargeBandNumber = 4078,
            FurnishChargingInformation = 4079,
            OriginalCalledNumber = 4080,
            FaxCall = 4081,
            ChargeUnitNumber = 4082,
            ChargeIndicator = 4083,
            OutgoingCallingPartyNumber = 4084,
            MCIDRequestIndicator = 4085,
            MCIDResponseIndicator = 4086,
            IngressMGCPDLCXReturnCode = 4087,
            EgressMGCPDLCXReturnCode = 4088,
            NetworkTranslatedAddressIndicator = 4089,
            ReservationRequestAccepted = 4090,
            ReservationRequestLostCount = 4091,
            ATMIngressConfiguredProfile = 4092,
            ATMEgressConfiguredProfile = 4093,
            ATMNegotiatedProfile = 4094,
            RouteListName = 4095,
            RouteName = 4096,
            MGCPScriptResponseString = 4097,
            OriginatingLegDSPStatistics = 4098,
            TerminatingLegDSPStatistics = 4099,
            IngressMediaGatewayPoolID = 4110,
            EgressMediaGatewayPoolID = 4111,
            IngressIntergatewayPacketInfo = 4112,
            EgressIntergatewayPacketInfo = 4113,
            OriginatingRemoteSIPHost = 4201,
            OriginatingLocalSIPHost = 4202,
            SIPOriginatingCallID = 4203,
            SourceIPAddress = 4204,
            IngressMediaDeviceAddress = 4205,
            EgressMediaDeviceAddress = 4206,
            InitialCodec = 4207,
            FinalCodec = 4208,
            IngressMediaDevicePort = 4209,
            EgressMediaDevicePort = 4210,
            OriginatingVPNID = 4211,
            TerminatingVPNID = 4212,
            MeterPulsesReceived = 4213,
            MeterPulsesSent = 4214,
            ChargeTariffInfo = 4215,
            AdviceOfChargeIndicator = 4216,
            ShortCallIndicator = 4217,
            ChargeLimitExceeded = 4218,
            CallRecoveredIndication = 4219,
            PartialCallingLineIdentity = 4220,
            ServiceActivation = 4221,
            PRIadviceOfcharge_InvokeType = 4222,
            PRI_AOC_S = 4223,
            PRI_AOC_D = 4224,
            PRI_AOC_E = 4225,
            PRI_AOC_InvokeFailure = 4226,
            RO_PR_Executed = 4227,
            RO_PR_OtherCallRef = 4228,
            RO_PR_TrunkGroupInfo = 4229,
            RO_PR_ReplacementChanID = 4230,
            RO_SwitchoverTimestamp = 4231,
            RejectingLocationLabel = 4232,
            RejectingLocationLabelDirection = 4233,
            PRI_AOC_E_2 = 4234,
            PRI_AOC_InvokeFailure_2 = 4235,
            H323_Destination = 4236,
            IngressRedirectingNumber = 4237,
            ServiceUsageData = 4239,
            CNAM_DIP = 4240,
            CallingPartyName = 4241,
            TerminatingRemoteSIPHost = 4242,
            TerminatingLocalSIPHost = 4243,
            LicenseRejectingReason = 4244,
            LicenseRejectingDirection = 4245,
            SIPIngressTransport = 4246,
            SIPRoutingURISource = 4247,
            SIPRoutingURI = 4248,
            OriginalSourceHeader = 4249,
            OriginalSourceURI = 4250,
            FinalDestinationURI = 4251,
            Non_E164_Destination_RouteSelectFailure = 4252,
            DomainScreeningFailureURI = 4253,
            SIPEgressTransport = 4254,
            SIPFinalSourceURI = 4255,

            LastSAMTimepoint_MilliSecond_2 = 4022,

            IAMTimepointReceived_ms = 4100,
            IAMTimepointSent_ms = 4101,
            ACMTimepointReceived_ms = 4102,
            ACMTimepointSent_ms = 4103,
            ANMTimepointReceived_ms = 4104,
            ANMTimepointSent_ms = 4105,
            FirstRELTimepoint_ms = 4106,
            SecondRELTimepoint_ms = 4107,
            RLCTimepointReceived_ms = 4108,
            RLCTimepointSent_ms = 4109,

            MGC_ID = 6000,
            FileStartTime = 6001,
            FileEndTime = 6002,
            TotalNumberOfCDBrecords = 6003,
            MGCVersion = 6004,
            InterimCDB = 6005,
            TTCContract = 6100,
            TTCContract_NOA = 6101,
            TTCChargeInfo = 6102,
            TTCChargeInfoType = 6103,
            TTCChargeAreaInfo = 6104
        }

        /// <summary>
        /// Matches the 4 raw header bytes, tag first and body length second, with no padding
        /// because of Pack = 1; ElementAt reads it straight from the pinned buffer.
        /// </summary>
        [StructLayout(LayoutKind.Sequential, Pack = 1)]
        private struct RecordHeader
        {
            public readonly CdbTag RecordType;
            public readonly ushort Length;
        }
    }
}
