/*
 * Reads RADIUS accounting packets out of the buffered byte stream, turns each Stop
 * Accounting-Request into one call record and saves it through DatabaseWriter. ReadBufferedRecords
 * copies the shared _internalBuffer into bufferArray. It then finds one packet per pass, walks
 * that packet's attributes into an Attributes object, and calls ClearBufferArray to drop the
 * consumed bytes until none are left. Repeated Stops are skipped by looking up
 * Acct-Multi-Session-Id in the CallSessions table; after a save, GetLatestCallID and
 * AddingCallSessionID link that id to the newest Calls row. Call direction comes from the DNPlanes
 * ranges through IsInDNplan, or from the vendor call-origin attribute when the equipment has no DN
 * plan.
 */
using System;
using System.Collections.Generic;
using System.Data;
using Microsoft.Data.SqlClient;
using System.Text;
using QuataRo.Tariscope.Common;
using QuataRo.Tariscope.Logic.Calls;
using QuataRo.Tariscope.Parsers;
using QuataRo.Tariscope.Parsers.Client;
using QuataRo.Tariscope.Parser.Parsers.Ribbon;
using CDR_Attributes = QuataRo.Tariscope.Parser.Parsers.Ribbon.Attributes;

namespace QuataRo.Tariscope.Parser.Parsers
{
    /// <summary>
    /// _internalBuffer, _equipmentId and _connectionString are not declared here and come from
    /// ParserBinaryBuffered.
    /// </summary>
    public class ParserSBC : ParserBinaryBuffered
    {
        private const string PBX_NAME = "Ribbon Communications";

        /// <summary>
        /// Length of the packet being processed; TruncateBuffer reads it, so
        /// it must be set before that runs.
        /// </summary>
        private int _recordLength;

        public override string PBXName => PBX_NAME;

        /// <summary>
        /// Working copy of the received bytes for one ReadBufferedRecords call; ClearBufferArray
        /// shrinks it from the front after each packet, and the outer loop ends when it is empty.
        /// </summary>
        private byte[] bufferArray = new byte[0];

        public ParserSBC()
        {
        }

        public ParserSBC(string connectionString) : base(connectionString)
        {
        }

        public ParserSBC(string connectionString, CallsController databaseWriter) : base(connectionString, databaseWriter)
        {
        }

        /// <summary>
        /// parameters[0] selects the answer: "EQUIPMENT" and "PREFERREDSOURCE" are answered here
        /// and every other key goes to the base class. An empty array throws
        /// IndexOutOfRangeException before the switch.
        /// </summary>
        public override object CustomCommand(string[] parameters)
        {
            switch (parameters[0])
            {
                case "EQUIPMENT":
                    return "Ribbon SBC 1000, 2000";
                case "PREFERREDSOURCE":
                    return "Radius";

                default:
                    return base.CustomCommand(parameters);
            }
        }

        /// <summary>
        /// Buffering, incoming TCP, RADIUS services and RADIUS decimal attributes are reported as
        /// supported; any other feature gets the base class answer.
        /// </summary>
        public override bool IsSupported(PbxParserFeature featureType)
        {
            switch (featureType)
            {
                case PbxParserFeature.Bufferization:
                    return true;

                case PbxParserFeature.IncomingTcp:
                    return true;

                case PbxParserFeature.RadiusServices:
                    return true;

                case PbxParserFeature.RadiusDecimalAttributes:
                    return true;

                default:
                    return base.IsSupported(featureType);
            }
        }

        protected override void OnEquipmentChanged()
        {
            base.OnEquipmentChanged();
        }

        /// <summary>
        /// Handles at most one Accounting-Request per pass of the inner for loop, so a buffer
        /// holding three packets takes three passes of the do loop. Each pass ends in
        /// ClearBufferArray(consumed). consumed is the end of the handled packet, or the whole
        /// buffer when no usable packet is found, so every pass shrinks the buffer and the loop
        /// ends.
        /// </summary>
        protected override void ReadBufferedRecords()
        {
            bufferArray = _internalBuffer.ToArray();
            Logger.Debug(string.Format("The packet with length of {0} bytes has been received from Radius accounting server", bufferArray.Length));
            // From here the parse reads only bufferArray; the list is emptied so the same bytes
            // are not parsed again on the next call.
            _internalBuffer.Clear();
            // Queried once per batch. It decides later whether direction comes from DN ranges or
            // from the call-origin attribute. A database error here is not caught in this method.
            bool isDNplanForPBX = IsDNplanForPBX(_equipmentId);
            if (isDNplanForPBX == false)
            {
                Logger.Debug($"There are no DN plans for SBC");
            }

            do
            {
                // Index of the first byte equal to 40 after the packet header; stays 0 when none
                // is found.
                int packetTypeIdxNum = 0;
                // Defaults to the whole buffer, so a pass that finds no usable packet discards
                // everything it scanned.
                int consumed = bufferArray.Length;
                // Scans byte by byte for a packet code. Example: with 30 buffered bytes only i =
                // 0..3 are tried, because at i = 4 the test 30 - 26 <= 4 ends the scan; a buffer
                // of 26 bytes or fewer is not scanned at all and is dropped whole.
                for (int i = 0; i <= bufferArray.Length - 1; i++)
                {
                    // Set to false when the packet must be skipped: truncated or bad attributes,
                    // an ingress-leg packet, or a session id already stored.
                    bool callHasBeenParsed = true;

                    //This functions is to check whether the latest packet was shorter than 26 byte
                    //Because the shortest Stop packets contain 26 bytes of data
                    //This way the program doesn't consume needlessly an extra RAM
                    if (bufferArray.Length - 26 <= i)
                    { break; }

                    // Code 4 is the RADIUS Accounting-Request code; processing starts at the first
                    // byte equal to 4, with no other header check.
                    if (bufferArray[i] == 4) //if we found an Accounting-Request packet...
                    {
                        Logger.Debug($"Beginning of the Accounting-Request packet process");
                        //Finding Acct-Session-Id attribute, it is the second attribute in the packet (type 0x28)
                        //We need it to find a PacketType attribute due to it can be at pos 26 or 33. It depends what does the length of the AcctMultiSessionId string
                        for (int s = i + 20; s <= bufferArray.Length - 1; s++)
                        {
                            // Takes the first byte equal to 40 after the 20-byte header, not a parsed
                            // attribute header.
                            if (bufferArray[s] == 40)
                            {
                                packetTypeIdxNum = s;
                                Logger.Debug($"The packet contains Acct-Session-Id (0x28)");
                                break;
                            }
                        }
                        // Collects the decoded values of this one packet; fields not received keep
                        // their defaults (null strings, 0, DateTime.MinValue).
                        CDR_Attributes attr = new CDR_Attributes();

                        //To get the length of the packet
                        byte[] arr = new byte[2] { bufferArray[i + 3], bufferArray[i + 2] };
                        // RADIUS stores the length big-endian in bytes 2 and 3; swapping them lets
                        // the little-endian BitConverter read it. Example: bytes 0x01 0x2C give
                        // 300.
                        attr.PacketLength = BitConverter.ToInt16(arr, 0);
                        // Rejects a length shorter than the 20-byte header or longer than the
                        // bytes left from i, and a status byte at packetTypeIdxNum + 5 past the
                        // buffer. Breaking here leaves consumed at the full buffer length, so the
                        // rest of the batch is discarded.
                        if (attr.PacketLength < 20 || attr.PacketLength > bufferArray.Length - i || packetTypeIdxNum + 5 >= bufferArray.Length)
                        {
                            Logger.Debug($"The packet length {attr.PacketLength} does not match the received data, packet processing is terminated.");
                            _recordLength = bufferArray.Length;
                            break;
                        }
                        // From here _recordLength is the packet length and drives truncation;
                        // consumed marks the end of this packet for the outer loop.
                        _recordLength = attr.PacketLength;
                        consumed = i + attr.PacketLength;

                        //removing the parsed packet from the buffer list
                        TruncateBuffer(_internalBuffer);

                        // The attribute at packetTypeIdxNum is read as six bytes: type, length and
                        // a 4-byte big-endian value whose last byte is at +5. A value of 2 marks a
                        // Stop packet; any other value goes to the Start branch and the packet is
                        // skipped.
                        if (bufferArray[packetTypeIdxNum + 5] == 2) // If the packet is Stop...
                        {
                            Logger.Debug($"The Stop packet was received, processing is in progress");
                            //Finding attributes within the packet
                            packetTypeIdxNum = packetTypeIdxNum + 6;
                            byte type;
                            // Remembers the previous type so that a vendor-specific header (26)
                            // switches the next step to vendor attribute numbers.
                            byte previousType = 0;
                            byte length;
                            string setupTimeSetting = "";
                            // Raw epoch seconds of setup and connect, kept to compute ring time;
                            // they stay 0 when the attribute is absent.
                            long connectEp = 0;
                            long setupEp = 0;
                            // Walks type, length, value triples while the index is below
                            // PacketLength; each step adds the current length, and the length < 2
                            // check stops a step that would not move forward.
                            do
                            {
                                // Get attrubite type and attribute length
                                if (packetTypeIdxNum + 1 >= bufferArray.Length)
                                {
                                    Logger.Debug($"The packet attributes exceed the received data. Processing of the packet is stopped.");
                                    callHasBeenParsed = false;
                                    break;
                                }
                                // packetTypeIdxNum is an absolute index into bufferArray.
                                type = bufferArray[packetTypeIdxNum];
                                // Type 26 is the RADIUS vendor-specific header: type, length and a
                                // 4-byte vendor id, taken as a fixed six bytes whatever its length
                                // byte says. The byte after it is read next as a vendor attribute
                                // type with its own length byte, so one vendor attribute is
                                // decoded per header.
                                if (type == 26)
                                {
                                    length = 6;
                                }
                                else
                                {
                                    length = bufferArray[packetTypeIdxNum + 1];
                                }

                                // Stops the packet when the length cannot move the walk forward or
                                // would run past the buffer. For vendor attributes it also
                                // requires six bytes, so the 4-byte numeric reads at +2..+5 stay
                                // inside the array.
                                if (length < 2 || packetTypeIdxNum + length > bufferArray.Length || (previousType == 26 && packetTypeIdxNum + 6 > bufferArray.Length))
                                {
                                    Logger.Debug($"The packet contains an attribute with invalid length {length}. Processing of the packet is stopped.");
                                    callHasBeenParsed = false;
                                    break;
                                }

                                if (previousType == 26)  // Checking whether the previous type was Generic-VSA (26) and therefore this this type is vendor attribute type
                                {
                                    // Vendor values start at +2. String values take length - 2
                                    // bytes as UTF-8, and numeric values are four big-endian bytes
                                    // at +2..+5.
                                    switch (type)
                                    {
                                        // Recognised but not stored; the walk moves past them.
                                        case 62:  //NET-Session-Generic-Id
                                            break;
                                        case 63:  //NET-Routing-Table-Number
                                            break;
                                        case 64:  // NET-Ingress-Signaling-Group
                                            break;
                                        case 65:  //NET-Egress-Signaling-Group
                                            break;
                                        case 68:  //NET-Ingress-Channel-Number
                                            break;
                                        case 69:  //NET-Egress-Channel-Number
                                            break;
                                        case 70: //NET-Call-Type
                                            break;
                                        case 74:  //NET-Calling-Name
                                            break;
                                        case 114: //NET-Call-Priority
                                            break;
                                        case 115: //NET-Recording-Type
                                            break;
                                        case 117: //NET-Recording-Leg
                                            break;
                                        case 131: //NET-Message-Authenticator
                                            break;
                                        case 136: //NetPortIDNum
                                            break;
                                        case 137: //IngressNetPortIDNum
                                            break;
                                        case 138: //EgressNetPortIDNum
                                            break;
                                        case 139: //NET-Associated-Data
                                            break;
                                        case 60: //NET-Session-Ingress-CallId
                                            // The four value bytes are reversed for the
                                            // little-endian BitConverter, and ToInt16 then reads
                                            // only the first two, the low-order 16 bits. Example:
                                            // 00 00 01 02 gives 258.
                                            arr = new byte[4] { bufferArray[packetTypeIdxNum + 5], bufferArray[packetTypeIdxNum + 4], bufferArray[packetTypeIdxNum + 3], bufferArray[packetTypeIdxNum + 2] };
                                            attr.NETSessionIngressCallId = BitConverter.ToInt16(arr, 0);
                                            Logger.Debug($"attr.NETSessionIngressCallId = " + attr.NETSessionIngressCallId.ToString());
                                            Logger.Debug($"The packet belongs to an Ingress call leg. Processing of the packet is stopped.");
                                            // An ingress-leg packet ends the walk, and the packet
                                            // is consumed without a call record; only egress-leg
                                            // packets continue.
                                            callHasBeenParsed = false;
                                            break;
                                        case 61: //NET-Session-Egress-CallId
                                            arr = new byte[4] { bufferArray[packetTypeIdxNum + 5], bufferArray[packetTypeIdxNum + 4], bufferArray[packetTypeIdxNum + 3], bufferArray[packetTypeIdxNum + 2] };
                                            attr.NETSessionEgressCallId = BitConverter.ToInt16(arr, 0);
                                            Logger.Debug($"attr.NETSessionEgressCallId = " + attr.NETSessionEgressCallId.ToString());
                                            Logger.Debug($"The packet belongs to an Egress call leg. Processing of the packet is continuing.");
                                            break;
                                        case 66: //NET-Primary-Routing-Number
                                            attr.NETPrimaryRoutingNumber = Encoding.UTF8.GetString(bufferArray, packetTypeIdxNum + 2, length - 2);
                                            break;
                                        case 67: //NET-Egress-Final-Routing-Num
                                            attr.NETEgressFinalRoutingNum = Encoding.UTF8.GetString(bufferArray, packetTypeIdxNum + 2, length - 2);
                                            break;
                                        case 71: //NET-Call-Origin
                                            arr = new byte[4] { bufferArray[packetTypeIdxNum + 5], bufferArray[packetTypeIdxNum + 4], bufferArray[packetTypeIdxNum + 3], bufferArray[packetTypeIdxNum + 2] };
                                            attr.NETCallOrigin = BitConverter.ToInt16(arr, 0);
                                            break;
                                        case 72: //NET-Calling-Number
                                            attr.NETCallingNumber = Encoding.UTF8.GetString(bufferArray, packetTypeIdxNum + 2, length - 2);
                                            // A number starting with "+" loses its first four
                                            // characters, the plus sign and the next three digits.
                                            // Example: "+12345678" becomes "45678"; shorter
                                            // strings are kept as received.
                                            if (attr.NETCallingNumber.Length >= 4 && attr.NETCallingNumber[0].ToString() == "+") attr.NETCallingNumber = attr.NETCallingNumber.Substring(4);
                                            break;
                                        case 73: //NET-Called-Number
                                            attr.NETCalledNumber = Encoding.UTF8.GetString(bufferArray, packetTypeIdxNum + 2, length - 2);
                                            if (attr.NETCalledNumber.Length >= 4 && attr.NETCalledNumber[0].ToString() == "+") attr.NETCalledNumber = attr.NETCalledNumber.Substring(4);
                                            break;
                                        case 75: //NET-SessionDC-Cause 
                                            // Only the last value byte is used, so the cause is 0
                                            // to 255. Example: value bytes 00 00 00 10 give 16.
                                            arr = new byte[2] { bufferArray[packetTypeIdxNum + 5], 0 };
                                            attr.NETDisconnectCause = BitConverter.ToInt16(arr, 0);
                                            break;
                                        case 76: //NET-SessionDC-Abort-Cause
                                            arr = new byte[2] { bufferArray[packetTypeIdxNum + 5], 0 };
                                            attr.NETAbortCause = BitConverter.ToInt16(arr, 0);
                                            break;
                                        case 77: //NET-Ingress-Channel-Id
                                            attr.NETIngressChannelId = Encoding.UTF8.GetString(bufferArray, packetTypeIdxNum + 2, length - 2);
                                            break;
                                        case 110: //NET-Setup-Time-UnixEpoch
                                            // Times arrive as decimal text of epoch seconds.
                                            // Convert.ToInt64 throws on non-numeric text, and this
                                            // walk is outside the try below, so that exception
                                            // leaves ReadBufferedRecords.
                                            setupTimeSetting = Encoding.UTF8.GetString(bufferArray, packetTypeIdxNum + 2, length - 2);
                                            attr.NETSetupTime = ParserCommon.GetDateFromUnix(Convert.ToInt64(setupTimeSetting));
                                            setupEp = Convert.ToInt64(setupTimeSetting);
                                            break;
                                        case 111: //NET-Alert-Time-UnixEpoch
                                            setupTimeSetting = Encoding.UTF8.GetString(bufferArray, packetTypeIdxNum + 2, length - 2);
                                            attr.NETAlertTime = ParserCommon.GetDateFromUnix(Convert.ToInt64(setupTimeSetting));
                                            break;
                                        case 112: //NET-Connect-Time-UnixEpoch
                                            setupTimeSetting = Encoding.UTF8.GetString(bufferArray, packetTypeIdxNum + 2, length - 2);
                                            attr.NETConnectTime = ParserCommon.GetDateFromUnix(Convert.ToInt64(setupTimeSetting));
                                            connectEp = Convert.ToInt64(setupTimeSetting);
                                            break;
                                        case 113: //NET-Disconnect-Time-UnixEpoch
                                            setupTimeSetting = Encoding.UTF8.GetString(bufferArray, packetTypeIdxNum + 2, length - 2);
                                            attr.NETDisconnectTime = ParserCommon.GetDateFromUnix(Convert.ToInt64(setupTimeSetting));
                                            break;
                                        case 116: //NET-Call-Duration
                                            arr = new byte[4] { bufferArray[packetTypeIdxNum + 5], bufferArray[packetTypeIdxNum + 4], bufferArray[packetTypeIdxNum + 3], bufferArray[packetTypeIdxNum + 2] };
                                            attr.NETCallDuration = BitConverter.ToInt16(arr, 0);
                                            break;
                                        case 118: //NET-Disconnect-Initiator
                                            arr = new byte[4] { bufferArray[packetTypeIdxNum + 5], bufferArray[packetTypeIdxNum + 4], bufferArray[packetTypeIdxNum + 3], bufferArray[packetTypeIdxNum + 2] };
                                            attr.NETDisconnectInitiator = BitConverter.ToInt16(arr, 0);
                                            break;
                                        case 130: //NET-Asserted-ID
                                            attr.NETPAssertedID = Encoding.UTF8.GetString(bufferArray, packetTypeIdxNum + 2, length - 2);
                                            break;
                                        case 132: //NET-Ingress-Local-Addr
                                            attr.NETIngressLocalAddr = Encoding.UTF8.GetString(bufferArray, packetTypeIdxNum + 2, length - 2);
                                            break;
                                        case 133: //NET-Ingress-Remote-Addr
                                            attr.NETIngressRemoteAddr = Encoding.UTF8.GetString(bufferArray, packetTypeIdxNum + 2, length - 2);
                                            break;
                                        case 134: //NET-Egress-Local-Addr
                                            attr.NETEgressLocalAddr = Encoding.UTF8.GetString(bufferArray, packetTypeIdxNum + 2, length - 2);
                                            break;
                                        case 135: //NET-Egress-Remote-Addr
                                            attr.NETEgressRemoteAddr = Encoding.UTF8.GetString(bufferArray, packetTypeIdxNum + 2, length - 2);
                                            break;
                                        case 140: //NET-Redirect-Number                             

                                            attr.NETRedirectNumber = Encoding.UTF8.GetString(bufferArray, packetTypeIdxNum + 2, length - 2);

                                            break;

                                        default:
                                            break;
                                    }
                                }
                                else //else if no previous type was "Generic-VSA" (26)
                                {
                                    switch (type)
                                    {
                                        case 44: //Acct-Session-Id
                                            attr.AcctSessionId = Encoding.UTF8.GetString(bufferArray, packetTypeIdxNum + 2, length - 2);
                                            break;
                                        case 50: //Acct-Multi-Session-Id
                                            // A 6-byte attribute (four value bytes) is ignored;
                                            // only other lengths are read as the session id and
                                            // checked against stored calls.
                                            if (length != 6)
                                            {
                                                attr.AcctMultiSessionId = Encoding.UTF8.GetString(bufferArray, packetTypeIdxNum + 2, length - 2);
                                                // Looks the id up in CallSessions for this
                                                // equipment; a match ends the walk and the packet is
                                                // skipped. A failed lookup returns false, and the
                                                // packet is processed.
                                                if (ExistenceOfCall(attr.AcctMultiSessionId, _equipmentId))
                                                {
                                                    callHasBeenParsed = false;
                                                    Logger.Debug($"The call with AcctMultiSessionId is in the database. Processing of the package is stopped.");
                                                }
                                            }
                                            break;

                                        default:
                                            break;
                                    }
                                }

                                // Set after decoding, so the next attribute knows whether it
                                // follows a vendor header.
                                previousType = type;

                                if (callHasBeenParsed == false)
                                {
                                    break;
                                }
                                // Advances by the attribute length; after a type-26 header that is
                                // the fixed 6.
                                packetTypeIdxNum = packetTypeIdxNum + length;

                            } while (packetTypeIdxNum < attr.PacketLength);


                            // A skipped packet breaks the for loop; consumed already points past
                            // it, so ClearBufferArray drops it.
                            if (callHasBeenParsed == false)
                            {
                                break;
                            }
                            // Errors while building or saving the call are logged and swallowed;
                            // the packet still counts as consumed.
                            try
                            {
                                Logger.Debug($"attr.NETSetupTime = " + (attr.NETSetupTime).ToString());
                                Logger.Debug($"attr.NETCallDuration = " + (attr.NETCallDuration).ToString());
                                Logger.Debug($"attr.NETDisconnectCause = " + (attr.NETDisconnectCause).ToString());
                                if (attr.NETCallingNumber != null)
                                { Logger.Debug($"attr.NETCallingNumber = " + (attr.NETCallingNumber).ToString()); }
                                else
                                { Logger.Debug($"attr.NETCallingNumber = NULL"); }
                                if (attr.NETCalledNumber != null)
                                { Logger.Debug($"attr.NETCalledNumber = " + (attr.NETCalledNumber).ToString()); }
                                else
                                { Logger.Debug($"attr.NETCalledNumber = NULL"); }
                                if (attr.NETRedirectNumber != null)
                                { Logger.Debug($"attr.NETRedirectNumber = " + (attr.NETRedirectNumber).ToString()); }
                                else
                                { Logger.Debug($"attr.NETRedirectNumber = NULL"); }
                                if (attr.NETIngressRemoteAddr != null)
                                { Logger.Debug($"attr.NETIngressRemoteAddr = " + (attr.NETIngressRemoteAddr).ToString()); }
                                else
                                { Logger.Debug($"attr.NETIngressRemoteAddr = NULL"); }
                                if (attr.NETEgressRemoteAddr != null)
                                { Logger.Debug($"attr.NETEgressRemoteAddr = " + (attr.NETEgressRemoteAddr).ToString()); }
                                else
                                { Logger.Debug($"attr.NETEgressRemoteAddr = NULL"); }
                                Logger.Debug($"attr.AcctMultiSessionId = " + (attr.AcctMultiSessionId).ToString());

                                // A disconnect cause of 0, including one never received, means no
                                // call is stored.
                                if (attr.NETDisconnectCause != 0)
                                {
                                    // Both numbers must be present and longer than one character.
                                    if (attr.NETCallingNumber != null && attr.NETCallingNumber.Length > 1 && attr.NETCalledNumber != null && attr.NETCalledNumber.Length > 1)
                                    {
                                        if (attr.NETPAssertedID != null)
                                        {
                                            Logger.Debug($"attr.NETPAssertedID = " + (attr.NETPAssertedID).ToString());
                                            // Takes the calling number from the text between
                                            // "ext=" and "@". Example: "sip:a;ext=2345@b" gives
                                            // "2345". If either marker is missing or at index 0,
                                            // the calling number stays as received.
                                            int start = attr.NETPAssertedID.IndexOf("ext=");
                                            int end = attr.NETPAssertedID.IndexOf("@");

                                            if (start > 0 && end > 0)
                                                attr.NETCallingNumber = attr.NETPAssertedID.Substring(start + 4, end - start - 4);
                                        }

                                        // CreateCall supplies the record; fields not set below
                                        // keep its defaults.
                                        CallItem call = DatabaseWriter.CreateCall();

                                        call.CallDateTime = attr.NETSetupTime;

                                        // The disconnect cause number is cast directly to
                                        // EnumTerminateReason.
                                        call.TerminateReason = (EnumTerminateReason)attr.NETDisconnectCause;
                                        call.CallDurationSeconds = attr.NETCallDuration;
                                        // Ring time is connect minus setup in epoch seconds.
                                        // Example: setup 1000 and connect 1007 give 7. A missing
                                        // connect time (0), or one not later than setup, gives 0.
                                        if (connectEp > setupEp)
                                        { call.RingTimeSeconds = (int)(connectEp - setupEp); }
                                        else
                                        { call.RingTimeSeconds = 0; }

                                        if (isDNplanForPBX == true)
                                        {
                                            bool dnlo = false;
                                            bool dnod = false;
                                            // IsInDNplan returns true when a number is in none of
                                            // the ranges, and both flags go to
                                            // DetectCallDirection. Each call reloads the ranges,
                                            // and a non-numeric number throws and is caught below.
                                            dnlo = IsInDNplan(attr.NETCallingNumber);
                                            dnod = IsInDNplan(attr.NETCalledNumber);
                                            call.DetectCallDirection(dnlo, dnod);
                                        }
                                        else
                                        {
                                            // Without a DN plan, origin 1 means Incoming, 2
                                            // Outgoing and 0 Internal; any other value leaves the
                                            // direction CreateCall set.
                                            if (attr.NETCallOrigin == 1) call.CallDirection = CallDirection.Incoming;
                                            if (attr.NETCallOrigin == 2) call.CallDirection = CallDirection.Outgoing;
                                            if (attr.NETCallOrigin == 0) call.CallDirection = CallDirection.Internal;
                                        }

                                        switch (call.CallDirection)
                                        {
                                            case CallDirection.Incoming:
                                                call.Terminator = attr.NETCalledNumber;
                                                call.CLID = attr.NETCallingNumber;

                                                // The ingress remote address is used whenever it was
                                                // received, even if empty; the egress one is used
                                                // only when ingress is absent.
                                                if (attr.NETIngressRemoteAddr != null)
                                                {
                                                    if (!String.IsNullOrEmpty(attr.NETIngressRemoteAddr))
                                                    { call.Originator = "G" + attr.NETIngressRemoteAddr; }
                                                    else
                                                    { call.Originator = "G0.0.0.0"; }
                                                }
                                                else
                                                {
                                                    if (!String.IsNullOrEmpty(attr.NETEgressRemoteAddr))
                                                    { call.Originator = "G" + attr.NETEgressRemoteAddr; }
                                                    else
                                                    { call.Originator = "G0.0.0.0"; }
                                                }

                                                break;

                                            case CallDirection.Outgoing:
                                                call.Originator = attr.NETCallingNumber;
                                                call.Dialnumber = attr.NETCalledNumber;

                                                if (attr.NETIngressRemoteAddr != null)
                                                {
                                                    if (!String.IsNullOrEmpty(attr.NETIngressRemoteAddr))
                                                    { call.Terminator = "G" + attr.NETIngressRemoteAddr; }
                                                    else
                                                    { call.Terminator = "G0.0.0.0"; }
                                                }
                                                else
                                                {
                                                    if (!String.IsNullOrEmpty(attr.NETEgressRemoteAddr))
                                                    { call.Terminator = "G" + attr.NETEgressRemoteAddr; }
                                                    else
                                                    { call.Terminator = "G0.0.0.0"; }
                                                }

                                                break;

                                            case CallDirection.Transit:
                                                // With a redirect number, the record is rebuilt from
                                                // an earlier call found by that number.
                                                if (attr.NETRedirectNumber != null)
                                                {
                                                    LimitedCallInfo pr = new LimitedCallInfo();
                                                    string cutNum = attr.NETRedirectNumber;

                                                    // Normalises the redirect number: first a leading
                                                    // "+" is dropped, then a leading "380". Example:
                                                    // "+3801234" becomes "1234".
                                                    if (cutNum.Substring(0, 1) == "+")
                                                    { cutNum = cutNum.Substring(1); };

                                                    if (cutNum.Substring(0, 3) == "380")
                                                    { cutNum = cutNum.Substring(3); };

                                                    // Passes the trimmed number, the call time and the
                                                    // equipment to LimitedCallInfo.ParentRecordSearch;
                                                    // the result's CallDirection picks the mapping
                                                    // below.
                                                    pr = pr.ParentRecordSearch(cutNum, _connectionString, call.CallDateTime, _equipmentId);

                                                    // A result direction of 2 turns the call into
                                                    // Incoming, with the redirect number as CLID and the
                                                    // found record's originator. A value of 3 keeps
                                                    // Transit and takes the found record's terminator.
                                                    // Any other value leaves these fields unset.
                                                    if (pr.CallDirection == 2)
                                                    {
                                                        call.CallDirection = CallDirection.Incoming;
                                                        call.CLID = cutNum;
                                                        call.Originator = pr.Originator;
                                                        call.Terminator = attr.NETCalledNumber;
                                                    }
                                                    if (pr.CallDirection == 3)
                                                    {
                                                        call.Originator = attr.NETCalledNumber;
                                                        call.Terminator = pr.Terminator;
                                                        call.Dialnumber = cutNum;

                                                    }
                                                }
                                                else
                                                {
                                                    // Without a redirect number, the called number is
                                                    // used as both Dialnumber and Terminator.
                                                    call.Originator = attr.NETCallingNumber;
                                                    call.Dialnumber = attr.NETCalledNumber;
                                                    call.Terminator = attr.NETCalledNumber;
                                                }

                                                break;

                                            case CallDirection.Internal:
                                                call.CLID = attr.NETCallingNumber;
                                                call.Dialnumber = attr.NETCalledNumber;

                                                if (attr.NETIngressRemoteAddr != null)
                                                {
                                                    call.Terminator = "G" + attr.NETIngressRemoteAddr;
                                                }
                                                else
                                                {
                                                    if (attr.NETEgressRemoteAddr != null)
                                                    {
                                                        call.Terminator = "G" + attr.NETEgressRemoteAddr;
                                                    }
                                                    else
                                                    {
                                                        call.Terminator = "G0.0.0.0";
                                                    }
                                                }

                                                // Originator uses the ingress local address whenever
                                                // an ingress remote address was received, otherwise
                                                // the egress local address.
                                                if (attr.NETIngressRemoteAddr != null)
                                                {
                                                    call.Originator = "G" + attr.NETIngressLocalAddr;
                                                }
                                                else
                                                {
                                                    if (attr.NETEgressLocalAddr != null)
                                                    {
                                                        call.Originator = "G" + attr.NETEgressLocalAddr;
                                                    }
                                                    else
                                                    {
                                                        call.Originator = "G0.0.0.0";
                                                    }
                                                }

                                                break;
                                        }

                                        Logger.Debug($"The packet attributes were processed.");

                                        // Save must run before GetLatestCallID, because the
                                        // session id is linked to the highest ID in Calls, which
                                        // must be the row just written.
                                        DatabaseWriter.Save(call, null);

                                        Logger.Debug($"Information about a new call was added to the database.");

                                        long latestCallID = GetLatestCallID();
                                        AddingCallSessionID(latestCallID, attr.AcctMultiSessionId, _equipmentId);

                                        Logger.Debug($"The AcctMultiSessionId value was added to the CallSessions table");
                                    }
                                    else
                                    {
                                        Logger.Debug($"---> Call information was not added to the database");
                                    }
                                }
                                else
                                {
                                    Logger.Debug($"---> Call information was not added to the database");
                                }
                            }
                            catch (Exception e)
                            {
                                Logger.Error(e.ToString());
                            }

                            // One Stop packet per byte scan; the outer loop repeats while
                            // unread bytes remain.
                            break;
                        }
                        else
                        {
                            Logger.Debug($"The Start packet was received, packet processing is terminated.");
                            break;
                        }
                    }
                }
                // Drops the handled bytes. consumed never exceeds the buffer length because of the
                // packet-length check.
                ClearBufferArray(consumed);

            } while (bufferArray.Length > 0);

        }

        /// <summary>
        /// Keeps the bytes after the first packetLength and shrinks bufferArray to them. Example:
        /// 300 bytes with packetLength 120 leave the last 180.
        /// </summary>
        private void ClearBufferArray(int packetLength)
        {
            byte[] arrayAfterRemoving = new byte[bufferArray.Length - packetLength];
            Array.Copy(bufferArray, packetLength, arrayAfterRemoving, 0, arrayAfterRemoving.Length);
            Array.Resize(ref bufferArray, arrayAfterRemoving.Length);
            arrayAfterRemoving.CopyTo(bufferArray, 0);
        }

        private long GetLatestCallID()
        {
            long latestCallID = 0;
            // Highest ID across the whole Calls table, not filtered by equipment; 0 when the table
            // is empty or the query fails.
            string query = "SELECT TOP(1) ID FROM Calls ORDER By ID DESC";
            try
            {
                using (var conn = new SqlConnection(_connectionString))
                {
                    conn.Open();
                    using (var readerSBC = MSSQL.NewQuery(conn, query, 30).ExecuteReader())
                    {
                        while (readerSBC.Read())
                        {
                            latestCallID = readerSBC.GetInt64(0);
                        }

                    }
                }
            }
            catch (Exception e)
            {
                Logger.Error(e.ToString());
            }
            return latestCallID;
        }

        /// <summary>
        /// Links a saved call to its session id and equipment in CallSessions, the table
        /// ExistenceOfCall reads. A null session id is stored as an empty string, and failures are
        /// only logged.
        /// </summary>
        private void AddingCallSessionID(long callID, string sessionID, int pbxid)
        {
            try
            {
                using (var conn = new SqlConnection(_connectionString))
                {
                    conn.Open();
                    string addquery = "INSERT INTO CallSessions (CallID, SessionID, PBXID) VALUES ('" + callID.ToString() + "', @SessionID, '" + pbxid.ToString() + "')";
                    var command = MSSQL.NewQuery(conn, addquery, 30);
                    command.Parameters.AddWithValue("@SessionID", sessionID ?? "");
                    command.ExecuteNonQuery();
                }
            }
            catch (Exception e)
            {
                Logger.Error(e.ToString());
            }
        }

        /// <summary>
        /// Returns true when DN lies in none of the equipment's ranges and false when a range
        /// contains it, the opposite of membership. Ranges are reloaded from the database on every
        /// call.
        /// </summary>
        private bool IsInDNplan(string DN)
        {
            bool result = true;
            DNrange range = new DNrange();
            List<DNrange> DNranges = new List<DNrange>();
            DNranges = range.GetRangeList(_equipmentId, _connectionString);
            // DN must be numeric text or Convert.ToInt64 throws. Range bounds are parsed as Int32,
            // so bounds above 2147483647 fail to convert.
            long DNfromCall = Convert.ToInt64(DN);

            foreach (var item in DNranges)
            {
                // Bounds are inclusive: with range 100-199, both 100 and 199 are inside, and 200
                // is not.
                if (DNfromCall >= Convert.ToInt32(item.FromDN) && DNfromCall <= Convert.ToInt32(item.ToDN))
                {
                    result = false;
                    break;
                }
            }
            return result;
        }

        /// <summary>
        /// True when DNPlanes has at least one row for pbxid; the first row is enough. Nothing here
        /// catches a database error.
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
        /// Returns the ID of the newest Calls row, by CallDateTime, whose Originator or CLID equals
        /// dn, or 0 when none matches. A null dn is searched as an empty string.
        /// </summary>
        private long ParentRecordSearch(string dn)
        {
            long ID = 0;

            using (var conn = new SqlConnection(_connectionString))
            {
                conn.Open();
                var command = MSSQL.NewQuery(conn, "SELECT TOP(1) ID FROM Calls WHERE Originator = @DN OR CLID = @DN ORDER BY CallDateTime DESC", 30);
                command.Parameters.AddWithValue("@DN", dn ?? "");
                using (var readerSBC = command.ExecuteReader())
                {
                    while (readerSBC.Read())
                    {
                        ID = readerSBC.GetInt64(0);
                    }
                }
            }

            return ID;

        }

        /// <summary>
        /// Removes whole multiples of _recordLength from the front of the list. Example: 250 bytes
        /// with length 100 removes 200 and leaves 50. _recordLength is at least 20 when this runs,
        /// so the division never divides by zero.
        /// </summary>
        private void TruncateBuffer(List<byte> buffer)
        {
            int times = buffer.Count / _recordLength;
            buffer.RemoveRange(0, _recordLength * times);
        }

        /// <summary>
        /// True when CallSessions already holds this session id for pbxid; a failed query is logged
        /// and gives false.
        /// </summary>
        private bool ExistenceOfCall(string MultiSessionId, int pbxid)
        {
            bool exists = false;
            string query = "SELECT ID FROM CallSessions WHERE SessionID = @SessionID"
                        + " AND PBXID = " + "'" + pbxid.ToString() + "'";
            try
            {
                using (var conn = new SqlConnection(_connectionString))
                {
                    conn.Open();
                    var command = MSSQL.NewQuery(conn, query, 30);
                    command.Parameters.AddWithValue("@SessionID", MultiSessionId ?? "");
                    using (var readerSBC = command.ExecuteReader())
                    {
                        while (readerSBC.Read())
                        {
                            exists = true;
                            break;
                        }
                    }
                }
            }
            catch (Exception e)
            {
                Logger.Error(e.ToString());
            }
            return exists;
        }
    }
}
