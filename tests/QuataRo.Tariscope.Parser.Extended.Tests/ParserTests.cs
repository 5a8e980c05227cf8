/*
 * Feeds hand-built call records to equipment parsers and checks the calls they produce.
 * RecordingCallsController takes each parser's DatabaseWriter role and keeps saved calls in a
 * list, numbering them 1, 2, 3 in save order, which the parent-link checks rely on. Parsers that
 * read settings or stored calls get a ConnectionString to an SQL Server started inside this
 * process. Each test calls ParseBlock with raw bytes, then checks the saved calls' times,
 * durations, directions, parties and links, and any blocks reported as errors.
 */
using System;
using System.Collections.Generic;
using System.Data.Common;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Reflection;
using System.Text;
using Microsoft.Data.SqlClient;
using QuataRo.Tariscope.Common;
using QuataRo.Tariscope.Parser;
using QuataRo.Tariscope.Parser.Equipment2;
using QuataRo.Tariscope.Parser.Grandstream;
using Xunit;

namespace QuataRo.Tariscope.Parser.Extended.Tests
{
    /// <summary>
    /// Keeps the calls a parser saves instead of writing them to the database.
    /// </summary>
    internal sealed class RecordingCallsController : ICallsController
    {
        /// <summary>
        /// Only CreateCall goes to _real; every save ends up in Saved instead.
        /// </summary>
        private readonly CallsController _real;
        public readonly List<CallItem> Saved = new List<CallItem>();

        public RecordingCallsController(ParserBase parser) { _real = new CallsController(null, parser); }

        public CallItem CreateCall() => _real.CreateCall();
        /// <summary>
        /// The ID is the list position after adding, so the first saved call gets 1, and
        /// ParentCallID assertions compare against these numbers.
        /// </summary>
        public void Save(CallItem newCall, Action<SqlConnection> saveExtendedAction = null) { Saved.Add(newCall); newCall.ID = Saved.Count; }
        /// <summary>
        /// The asynchronous save runs synchronously, so Saved is complete once ParseBlock returns;
        /// the extended and after-add actions are not run.
        /// </summary>
        public void SaveAsync(CallItem newCall, Action<SqlConnection> saveExtendedAction = null, Action[] afterAddAction = null) => Save(newCall);
        /// <summary>
        /// The remaining members do nothing, so extended info, parent updates and flushes are not
        /// recorded.
        /// </summary>
        public void SaveExtendedInfo(string[] fieldValues, long callId, DbCommand cmdSaveExtended) { }
        public void UpdateParent(SqlConnection cn, long id, long newParentId, RecordTypeEnum? newRecordType = null) { }
        public void Flush() { }
    }

    public class ParserTests
    {
        // These parsers read no settings from the database, so the equipment change runs as is.
        private static RecordingCallsController Prepare(ParserBase parser, List<ParserErrorEventArgs> errors)
        {
            var writer = new RecordingCallsController(parser);
            parser.DatabaseWriter = writer;
            parser.ActivePbxId = 1;
            parser.ParseError += (s, e) => errors.Add(e);
            return writer;
        }

        /// <summary>
        /// Caches the connection string so the SqlServer program is started once per process and
        /// shared by every test that needs it.
        /// </summary>
        private static string _standIn;

        // The SQL Server stand-in (stubs/SqlServer) listening in this process; it answers every
        // request with an empty result, so stored parser settings fall back to their defaults.
        private static string StandInConnectionString()
        {
            if (_standIn == null)
            {
                // Listening on port 0 makes the OS pick a free port, and the listener is stopped
                // again so the SqlServer program can bind that port.
                var probe = new TcpListener(IPAddress.Loopback, 0);
                probe.Start();
                int port = ((IPEndPoint)probe.LocalEndpoint).Port;
                probe.Stop();
                // Main is private and static, so it is found by reflection and called with the
                // port as its only argument; Invoke returns before any test connects.
                Assembly.Load("SqlServer").GetType("SqlServer.Program").GetMethod("Main", BindingFlags.NonPublic | BindingFlags.Static)
                    .Invoke(null, new object[] { new[] { port.ToString() } });
                _standIn = $"Data Source=127.0.0.1,{port};User ID=sa;Password=x;Encrypt=False;Connect Timeout=10";
            }
            return _standIn;
        }

        /// <summary>
        /// Builds one XML call record with the given ISO 8601 duration; the other fields are fixed,
        /// such as dialed number 5551234, calling number 2001 and terminating entity sbc1.
        /// </summary>
        private static string AvayaCall(string duration) => "<call>\r\n"
            + "<call_time>2024-03-15T10:00:00+00:00</call_time><duration>" + duration + "</duration><condition_code>9</condition_code>"
            + "<feature_flag>0</feature_flag><bcc>0</bcc><ma_uui>0</ma_uui><resource_flag>0</resource_flag><bandwidth>0</bandwidth>"
            + "<av_gsid>0</av_gsid><codec>G711</codec><parties><dialed_number>5551234</dialed_number><calling_number>2001</calling_number></parties>"
            + "<sip_entities><terminating>sbc1</terminating><originating>sm1</originating></sip_entities>"
            + "<ip_addresses><calling>10.0.0.1</calling><called>10.0.0.2</called></ip_addresses>"
            + "<usage><voice>1</voice><video>0</video><fax>0</fax><text>0</text><other>0</other></usage>"
            + "<tenant_ids><calling>1</calling><called>1</called></tenant_ids>\r\n</call>\r\n";

        /// <summary>
        /// Encodes a 2-byte big-endian tag, a 2-byte big-endian length and then the value; for
        /// example, Tlv(4008, 0x00, 0x01) gives 0F A8 00 02 00 01.
        /// </summary>
        private static byte[] Tlv(ushort tag, params byte[] value)
        {
            return new[] { (byte)(tag >> 8), (byte)tag, (byte)(value.Length >> 8), (byte)value.Length }.Concat(value).ToArray();
        }

        /// <summary>
        /// U32 and U16 write an integer most significant byte first, as the big-endian record
        /// format needs.
        /// </summary>
        private static byte[] U32(uint v) => new[] { (byte)(v >> 24), (byte)(v >> 16), (byte)(v >> 8), (byte)v };
        private static byte[] U16(ushort v) => new[] { (byte)(v >> 8), (byte)v };

        /// <summary>
        /// Wraps the concatenated field TLVs in one outer TLV with tag 1110, whose length is the
        /// total size of the fields.
        /// </summary>
        private static byte[] EndOfCall(params byte[][] fields)
        {
            return Tlv(1110, fields.SelectMany(x => x).ToArray());
        }

        [Fact]
        public void CiscoPgw_BigEndianEndOfCallRecordGivesOneCall_AndADuplicateFieldIsReported()
        {
            var p = new ParserCiscoPGW();
            var errors = new List<ParserErrorEventArgs>();
            var writer = Prepare(p, errors);
            uint answer = 1710496812; // 2024-03-15 10:00:12 UTC
            var record = EndOfCall(
                Tlv(4103, U32(answer - 10)),                   // ACM sent
                Tlv(4104, U32(answer)),                        // ANM received
                Tlv(4106, U32(answer + 208)),                  // first REL
                Tlv(4008, U16(1)), Tlv(4009, U16(2)),          // originating trunk group / member
                Tlv(4015, U16(3)), Tlv(4016, U16(4)),          // terminating trunk group / member
                Tlv(4014, Encoding.ASCII.GetBytes("5551234")), // called number
                Tlv(4011, Encoding.ASCII.GetBytes("2001")));   // charged number

            p.ParseBlock(record);
            // This record repeats tag 4008; it yields the single error and no saved call.
            p.ParseBlock(EndOfCall(Tlv(4008, U16(1)), Tlv(4008, U16(1))));

            var c = Assert.Single(writer.Saved);
            Assert.Equal(DateTimeOffset.FromUnixTimeSeconds(answer).LocalDateTime, c.CallDateTime);
            // The duration runs from the answer time to the release time (answer + 208), and the
            // ring time from answer - 10 to the answer.
            Assert.Equal(208, c.CallDurationSeconds);
            Assert.Equal(10, c.RingTimeSeconds);
            Assert.Equal(CallDirection.Transit, c.CallDirection);
            // Trunk group and member are each written as three digits after L: group 1 and member
            // 2 give L001002.
            Assert.Equal("L001002", c.Originator);
            Assert.Equal("L003004", c.Terminator);
            Assert.Equal("5551234", c.Dialnumber);
            Assert.Equal("2001", c.CLID);
            Assert.Single(errors);
        }

        [Fact]
        public void Grandstream_InboundCsvRowGivesAnIncomingCall()
        {
            var p = new ParserGrandstream();
            var writer = Prepare(p, new List<ParserErrorEventArgs>());
            // Nineteen filled fields and then 13 empty ones. The first two timestamps, 10:00:00
            // and 10:00:10, give the 10-second ring time, and the duration comes from the 150
            // field rather than the 160 one.
            string row = "1,,5551234,2001,from-trunk,5551234,SIP/trunk-1,SIP/2001-2,Dial,SIP/2001,2024-03-15 10:00:00,"
                       + "2024-03-15 10:00:10,2024-03-15 10:02:40,160,150,ANSWERED,DOCUMENTATION,1710496800.1,Inbound"
                       + new string(',', 13);

            p.ParseBlock(Encoding.ASCII.GetBytes(row + "\r\n"));

            var c = Assert.Single(writer.Saved);
            Assert.Equal(new DateTime(2024, 3, 15, 10, 0, 0), c.CallDateTime);
            Assert.Equal(150, c.CallDurationSeconds);
            Assert.Equal(10, c.RingTimeSeconds);
            Assert.Equal(CallDirection.Incoming, c.CallDirection);
            Assert.Equal("5551234", c.CLID);
            Assert.Equal("2001", c.Terminator);
        }

        [Fact]
        public void LgGhx_OutgoingRowGoesFromTheExtensionToTheTrunk_AndABadDateIsReported()
        {
            var p = new ParserLgGhx();
            var errors = new List<ParserErrorEventArgs>();
            var writer = Prepare(p, errors);
            // Fixed-width rows padded to 70 characters: extension 201, trunk 5 (written as
            // L000005), duration 00:02:30, time 10:00, a dd/mm/yy date, O and the dialed number.
            string good = "201 5 00:02:30 10:00 15/03/24 O 5551234".PadRight(70);
            // Month 13 makes the date invalid, so this row is reported with its full text as the
            // error block and is not saved.
            string bad = "201 5 00:02:30 10:00 15/13/24 O 5551234".PadRight(70);

            p.ParseBlock(Encoding.ASCII.GetBytes(good + "\r\n" + bad + "\r\n"));

            var c = Assert.Single(writer.Saved);
            Assert.Equal(new DateTime(2024, 3, 15, 10, 0, 0), c.CallDateTime);
            Assert.Equal(150, c.CallDurationSeconds);
            Assert.Equal(CallDirection.Outgoing, c.CallDirection);
            Assert.Equal("201", c.Originator);
            Assert.Equal("L000005", c.Terminator);
            Assert.Equal("5551234", c.Dialnumber);
            Assert.Equal(bad, Assert.Single(errors).Block);
        }
        [Fact]
        public void AvayaSessionManager_XmlCallGivesAnOutgoingCall_AndACallMissingItsPartiesIsReported()
        {
            var p = new ParserAvayaSessionManager();
            var errors = new List<ParserErrorEventArgs>();
            var writer = Prepare(p, errors);
            string call = AvayaCall("PT2M30.0S");

            // The second call has only a duration and no parties; its error block is its closing
            // </call> line.
            p.ParseBlock(Encoding.ASCII.GetBytes(call + "<call>\r\n<duration>PT1M0.0S</duration>\r\n</call>\r\n"));

            var c = Assert.Single(writer.Saved);
            Assert.Equal(DateTimeOffset.Parse("2024-03-15T10:00:00+00:00").LocalDateTime, c.CallDateTime);
            Assert.Equal(150, c.CallDurationSeconds);
            Assert.Equal(CallDirection.Outgoing, c.CallDirection);
            Assert.Equal("2001", c.Originator);
            // The terminating entity sbc1 becomes the terminator with a G prefix.
            Assert.Equal("Gsbc1", c.Terminator);
            Assert.Equal("5551234", c.Dialnumber);
            Assert.Equal("</call>", Assert.Single(errors).Block);
        }

        [Fact]
        public void AvayaSessionManager_DurationWithWholeSecondsKeepsTheSeconds()
        {
            var p = new ParserAvayaSessionManager();
            var writer = Prepare(p, new List<ParserErrorEventArgs>());
            // The same call without a fractional second part must still give 2 × 60 + 30 = 150
            // seconds.
            string call = AvayaCall("PT2M30S");

            p.ParseBlock(Encoding.ASCII.GetBytes(call));

            Assert.Equal(150, Assert.Single(writer.Saved).CallDurationSeconds);
        }

        [Fact]
        public void Elcom_PipeSeparatedIncomingRowTakesTheTrunkAsOriginator()
        {
            var p = new ParserElcom();
            var writer = Prepare(p, new List<ParserErrorEventArgs>());
            // The first line is a header. In the data row, 001:002 becomes originator L001002,
            // type 1 comes out as incoming, A (5551234) becomes the CLID and B (2001) the
            // terminator.
            string rows = "TML1 | TML2 | DATE | DUR | TYPE | A | B\r\n"
                        + "001:002 | 000:000 | 15.03.2024 10:00:00 | 150 | 1 | 5551234 | 2001 |\r\n";

            p.ParseBlock(Encoding.ASCII.GetBytes(rows));

            var c = Assert.Single(writer.Saved);
            Assert.Equal(new DateTime(2024, 3, 15, 10, 0, 0), c.CallDateTime);
            Assert.Equal(150, c.CallDurationSeconds);
            Assert.Equal(CallDirection.Incoming, c.CallDirection);
            Assert.Equal("L001002", c.Originator);
            Assert.Equal("2001", c.Terminator);
            Assert.Equal("5551234", c.CLID);
        }
        [Fact]
        public void OpenScapeBusiness_PipeSeparatedIncomingRowTakesTheLineAsTerminatorAndTheNumberAsClid()
        {
            var p = new QuataRo.Tariscope.Parser.Equipment.ParserOpenScapeBussinesV1();
            var writer = Prepare(p, new List<ParserErrorEventArgs>());
            string rows = "Date|Time|CO|Line|Ring|Duration|Number|Charges|Type|Card|Id|Unit|Att|DNIS\r\n"
                        + "15.03.24|10:02:40|12|2001|00:10|00:02:30|5551234||31|||||\r\n";

            p.ParseBlock(Encoding.ASCII.GetBytes(rows));

            var c = Assert.Single(writer.Saved);
            Assert.Equal(CallDirection.Incoming, c.CallDirection);
            Assert.Equal("2001", c.Terminator);
            Assert.Equal("5551234", c.CLID);
        }

        [Fact]
        public void SiemensHiPath_TransferLegLinksToTheLatestCallOnItsRoute()
        {
            var p = new QuataRo.Tariscope.Parser.Equipment.ParserSiemensHiPath();
            var writer = Prepare(p, new List<ParserErrorEventArgs>());
            static string Row(string time, string code) => ("15.03.24" + time + "  1  2001" + "00:05" + "00:02:30" + "5551234".PadRight(25)).PadRight(74) + code;

            // Two calls on the same route at 10:00 and 11:00, then a transfer at 11:03 that links
            // to call 2 (11:00), not call 1.
            p.ParseBlock(Encoding.ASCII.GetBytes(Row("10:00:00", "1 ") + "\r\n" + Row("11:00:00", "1 ") + "\r\n" + Row("11:03:00", "5 ") + "\r\n"));

            Assert.Equal(3, writer.Saved.Count);
            Assert.Equal(RecordTypeEnum.Transfer, writer.Saved[2].RecordType);
            Assert.Equal(2L, writer.Saved[2].ParentCallID);
        }

        [Fact]
        public void Dk2000_ConferenceLegLinksToTheConferenceItOverlaps_NotToAnEarlierOneOfTheSameParty()
        {
            var p = new ParserDK2000();
            var writer = Prepare(p, new List<ParserErrorEventArgs>());
            // Each row has the date 240315, a time and parties U2001 and U3001, padded to 53
            // characters; then comes a duration right-aligned in 6 characters and 15 spaces,
            // putting C at column 74.
            static string Row(string time, string duration) => ("I 240315 " + time + "  U2001  U3001").PadRight(53) + duration.PadLeft(6) + new string(' ', 15) + "C";

            // 10:00:00 for 60 s, 10:00:30 for 30 s and 15:00:00 for 60 s. The second starts inside
            // the first and links to ID 1; the third overlaps nothing and stays unlinked although
            // the party is the same.
            p.ParseBlock(Encoding.ASCII.GetBytes(string.Concat(new[] { Row("100000", "60"), Row("100030", "30"), Row("150000", "60") }.Select(r => r.PadRight(105) + "\r\n"))));

            Assert.Equal(new long?[] { null, 1, null }, writer.Saved.Select(c => c.ParentCallID));
        }

        [Fact]
        public void Mediant800_RingTimeRunsFromSetupToConnect_OrToReleaseWhenUnanswered()
        {
            var p = new QuataRo.Tariscope.Parser.Mediant.ParserMediant { ConnectionString = StandInConnectionString() };
            var writer = Prepare(p, new List<ParserErrorEventArgs>());
            static string Row(string connect)
            {
                // A 921-space row with text at fixed offsets: CALL_END at 38, the numbers at 212
                // and 296, 60 at 380, and the setup, connect and release times at 451, 487 and
                // 523. Remove followed by Insert keeps the length at 921.
                var row = new StringBuilder(new string(' ', 921));
                foreach (var (at, text) in new[] { (38, "CALL_END"), (212, "5421001"), (296, "5551234"), (380, "60"),
                    (451, "10:00:00.000 UTC Fri Mar 15 2024"), (487, connect), (523, "10:01:07.000 UTC Fri Mar 15 2024") })
                    row.Remove(at, text.Length).Insert(at, text);
                return row.ToString();
            }

            // Setup is 10:00:00 and release 10:01:07. The answered row rings until connect at
            // 10:00:07, giving 7 s; the row with an empty connect field rings until release,
            // giving 67 s.
            p.ParseBlock(Encoding.ASCII.GetBytes(Row("10:00:07.000 UTC Fri Mar 15 2024") + "\r\n" + Row("") + "\r\n"));

            Assert.Equal(new[] { 7, 67 }, writer.Saved.Select(c => c.RingTimeSeconds));
        }

        // A stored call in the stand-in that a later leg finds as its parent by its auth code.
        private static void StoreCall(long id, long parentCallId, string authCode)
        {
            // ProjectCode receives the same value as AuthCode through the shared @auth parameter,
            // and the Mitel rows pass that value as their project code.
            using (var cn = new SqlConnection(StandInConnectionString()))
            {
                cn.Open();
                var cmd = new SqlCommand("INSERT INTO [Calls] ([ID], [ParentCallId], [AuthCode], [ProjectCode]) VALUES (@id, @parent, @auth, @auth)", cn);
                cmd.Parameters.AddWithValue("@id", id);
                cmd.Parameters.AddWithValue("@parent", parentCallId);
                cmd.Parameters.AddWithValue("@auth", authCode);
                cmd.ExecuteNonQuery();
            }
        }

        // An extended (207-character) inbound row: trunk 0123, party field, CLID, project and auth codes.
        private static string MitelExtendedInboundRow(string party, string clid, string projectCode, string authCode)
        {
            // Date and time padded to 19, duration to 9, trunk T0123 to 8, then "0005 ", which
            // puts the party field at column 41.
            var row = new StringBuilder(" 03/15 10:00:00".PadRight(19) + "00:02:30".PadRight(9) + "T0123".PadRight(8) + "0005 ");
            // 113 - 66 pads from the end of the party field (41 + 25 = 66) to the CLID at column
            // 113; the project code starts at 153, the auth code at 164, and the row is padded to
            // 207.
            row.Append(party.PadRight(25)).Append(' ', 113 - 66).Append(clid.PadRight(40)).Append(projectCode.PadRight(11)).Append(authCode);
            return row.ToString().PadRight(207);
        }

        // The equipment setup loads the numbering plan through a stored procedure; the extended
        // rows need only the text buffer and the default settings.
        private static RecordingCallsController PrepareMitel(ParserMitelSX2000 p)
        {
            // Unlike Prepare, this sets no ActivePbxId and adds no ParseError handler, so parse
            // errors are not collected.
            var writer = new RecordingCallsController(p);
            p.DatabaseWriter = writer;
            // Both fields are private and set by name through reflection, so renaming either one
            // breaks these tests only at run time.
            typeof(ParserTextStream).GetField("_internalBuffer", BindingFlags.NonPublic | BindingFlags.Instance).SetValue(p, new StringBuilder());
            typeof(ParserMitelSX2000).GetField("_config", BindingFlags.NonPublic | BindingFlags.Instance).SetValue(p, new MitelParserConfiguration());
            return writer;
        }

        [Fact]
        public void MitelSX2000_TransferLegWithAnAuthCodeAndOnePartyKeepsItsClid()
        {
            var p = new ParserMitelSX2000 { ConnectionString = StandInConnectionString() };
            var writer = PrepareMitel(p);
            // Call 9001, whose parent is 41, is stored under PC900101, the row's project code; the
            // saved leg takes 41 as its parent.
            StoreCall(9001, 41, "PC900101");

            // One party (2001) plus an auth code: the CLID 5551234 is kept rather than replaced.
            p.ParseBlock(Encoding.ASCII.GetBytes(MitelExtendedInboundRow("2001", "5551234", "PC900101", "AC900101") + "\r\n"));

            var c = Assert.Single(writer.Saved);
            Assert.Equal(41L, c.ParentCallID);
            Assert.Equal("2001", c.Terminator);
            Assert.Equal("5551234", c.CLID);
        }

        [Fact]
        public void MitelSX2000_TransferLegWithoutAnAuthCodeAndOnePartyIsLinkedToItsParent()
        {
            var p = new ParserMitelSX2000 { ConnectionString = StandInConnectionString() };
            var writer = PrepareMitel(p);
            StoreCall(9002, 42, "PC900201");

            // As in the previous test but with an empty auth code; the leg still finds parent 42
            // through project code PC900201.
            p.ParseBlock(Encoding.ASCII.GetBytes(MitelExtendedInboundRow("2001", "5551234", "PC900201", "") + "\r\n"));

            var c = Assert.Single(writer.Saved);
            Assert.Equal(42L, c.ParentCallID);
            Assert.Equal("2001", c.Terminator);
            Assert.Equal("5551234", c.CLID);
        }

        [Fact]
        public void MitelSX2000_ExtendedDigitRowTakesItsPartiesAndFlagsFromTheExtendedColumns()
        {
            var p = new ParserMitelSX2000();
            var writer = PrepareMitel(p);
            // _fields is replaced with the list from the private static GetSmdrFieldsExtended, so
            // the row below is read with that field layout.
            typeof(ParserMitelSX2000).GetField("_fields", BindingFlags.NonPublic | BindingFlags.Instance)
                .SetValue(p, typeof(ParserMitelSX2000).GetMethod("GetSmdrFieldsExtended", BindingFlags.NonPublic | BindingFlags.Static).Invoke(null, null));

            p.ParseBlock(Encoding.ASCII.GetBytes((" 03/15 10:00".PadRight(16) + "00:02:30 2001234".PadRight(22) + "5551234").PadRight(64) + "I 3001234".PadRight(76) + "\r\n"));

            var c = Assert.Single(writer.Saved);
            Assert.Equal(CallDirection.Outgoing, c.CallDirection);
            Assert.Equal("2001234", c.Originator);
            Assert.Equal("3001234", c.Terminator);
        }

        [Fact]
        public void MitelSX2000_ExtendedRowInThe12PmHourStaysOnItsDay()
        {
            var p = new ParserMitelSX2000 { ConnectionString = StandInConnectionString() };
            var writer = PrepareMitel(p);

            // Remove(7, 9) drops the time 10:00:00 and the padding space after it, and 12:30:00p
            // takes those nine characters; 12:30 pm must stay 12:30 on the same day.
            p.ParseBlock(Encoding.ASCII.GetBytes(MitelExtendedInboundRow("2001", "5551234", "PC900301", "").Remove(7, 9).Insert(7, "12:30:00p") + "\r\n"));

            Assert.Equal(new TimeSpan(12, 30, 0), Assert.Single(writer.Saved).CallDateTime.TimeOfDay);
        }

        [Fact]
        public void SapBcm_DisconnectEventClosesTheIncomingCallOfTheSameId_AndARowWithoutATimestampIsReported()
        {
            var p = new ParserSapBCM { ConnectionString = StandInConnectionString() };
            var errors = new List<ParserErrorEventArgs>();
            var writer = Prepare(p, errors);
            string rows = "2024-03-15 10:00:00.000 SipBridge> CALL_COMING {A1};IP=10.0.0.9;CALLER=5551234;CALLED=2001;\r\n"
                        + "SipBridge> CALL_COMING {A2};IP=10.0.0.9;CALLER=5551234;CALLED=2001;\r\n"
                        + "2024-03-15 10:02:30.000 CALL_DISCONNECT {A1};CAUSE=16;\r\n";

            p.ParseBlock(Encoding.ASCII.GetBytes(rows));

            var c = Assert.Single(writer.Saved);
            // Timestamps are read as UTC and saved as local time.
            Assert.Equal(new DateTime(2024, 3, 15, 10, 0, 0, DateTimeKind.Utc).ToLocalTime(), c.CallDateTime);
            Assert.Equal(150, c.CallDurationSeconds);
            Assert.Equal(CallDirection.Incoming, c.CallDirection);
            // The IP address becomes the originator with a G prefix.
            Assert.Equal("G10.0.0.9", c.Originator);
            Assert.Equal("2001", c.Terminator);
            Assert.Equal("5551234", c.CLID);
            Assert.StartsWith("SipBridge>", Assert.Single(errors).Block);
        }

        [Fact]
        public void SapBcm_OutgoingEventStartingOnTheThirdLineOfAnotherIsStillHandled()
        {
            var p = new ParserSapBCM { ConnectionString = StandInConnectionString() };
            var errors = new List<ParserErrorEventArgs>();
            var writer = Prepare(p, errors);
            // Each CALL_OUT event spans two lines, and B2's starts on the third line. B1 is never
            // disconnected, so only B2 (60 s) and B3 (30 s) are saved.
            string rows = "2024-03-15 10:00:00.000 SipBridge< CALL_OUT {B1};IP=10.0.0.9;\r\n"
                        + ";BillAs=2001;BNumber=5551234;CALL_ID=B1;\r\n"
                        + "2024-03-15 10:00:05.000 SipBridge< CALL_OUT {B2};IP=10.0.0.9;\r\n"
                        + ";BillAs=2002;BNumber=5554321;CALL_ID=B2;\r\n"
                        + "\r\n"
                        + "2024-03-15 10:01:05.000 CALL_DISCONNECT {B2};CAUSE=16;\r\n"
                        + "2024-03-15 10:02:00.000 SipBridge< CALL_OUT {B3};IP=10.0.0.9;\r\n"
                        + ";BillAs=2003;BNumber=5550000;CALL_ID=B3;\r\n"
                        + "\r\n"
                        + "2024-03-15 10:02:30.000 CALL_DISCONNECT {B3};CAUSE=16;\r\n";

            p.ParseBlock(Encoding.ASCII.GetBytes(rows));

            Assert.Empty(errors);
            Assert.Equal(new[] { "B2", "B3" }, writer.Saved.Select(c => c.ProjectCode));
            Assert.Equal(new[] { "5554321", "5550000" }, writer.Saved.Select(c => c.Dialnumber));
            Assert.Equal(new[] { 60, 30 }, writer.Saved.Select(c => c.CallDurationSeconds));
        }

        [Theory]
        [InlineData("2024-03-15 10:00:10.000 doJoin J1")]
        [InlineData("2024-03-15 10:00:05.000 CALL_REJECTED {J1};")]
        public void SapBcm_IncomingCallJoinedOrRejectedBeforeAnyLegIsSaved(string firstEvent)
        {
            var p = new ParserSapBCM { ConnectionString = StandInConnectionString() };
            var errors = new List<ParserErrorEventArgs>();
            var writer = Prepare(p, errors);
            string rows = "2024-03-15 10:00:00.000 SipBridge> CALL_COMING {J1};IP=10.0.0.9;CALLER=5551234;CALLED=2001;\r\n"
                        + firstEvent + "\r\n"
                        + "2024-03-15 10:02:30.000 CALL_DISCONNECT {J1};CAUSE=16;\r\n";

            p.ParseBlock(Encoding.ASCII.GetBytes(rows));

            Assert.Empty(errors);
            var c = Assert.Single(writer.Saved);
            Assert.Equal(CallDirection.Incoming, c.CallDirection);
            Assert.Equal(150, c.CallDurationSeconds);
        }

        [Fact]
        public void SapBcm_LegsAfterAJoinAreLinkedAndTheAnsweredLegGetsItsTalkTime()
        {
            var p = new ParserSapBCM { ConnectionString = StandInConnectionString() };
            var errors = new List<ParserErrorEventArgs>();
            var writer = Prepare(p, errors);
            // T1 arrives at 10:00:00 for 2001, CALL_INFO names 3001 at 10:00:05, the join comes at
            // 10:00:15, the transfer to 3002 at 10:01:15 and the disconnect at 10:02:15.
            string rows = "2024-03-15 10:00:00.000 SipBridge> CALL_COMING {T1};IP=10.0.0.9;CALLER=5551234;CALLED=2001;\r\n"
                        + "2024-03-15 10:00:05.000 CALL_INFO {T1};ADDR=3001;\r\n"
                        + "2024-03-15 10:00:15.000 doJoin T1\r\n"
                        + "2024-03-15 10:01:15.000 SipBridge INTERNAL_TRANSFER_COMPLETE {T1};ADDR=3002;\r\n"
                        + "2024-03-15 10:02:15.000 CALL_DISCONNECT {T1};CAUSE=16;\r\n";

            p.ParseBlock(Encoding.ASCII.GetBytes(rows));

            Assert.Empty(errors);
            // Each later leg's originator is the previous leg's terminator, and both later legs
            // link to call 1.
            Assert.Equal(new[] { "2001", "3001", "3002" }, writer.Saved.Select(c => c.Terminator));
            Assert.Equal(new[] { "2001", "3001" }, writer.Saved.Skip(1).Select(c => c.Originator));
            Assert.Equal(new long?[] { 1, 1 }, writer.Saved.Skip(1).Select(c => c.ParentCallID));
            // The durations match the gaps 10:00:00 to 10:00:05, 10:00:15 to 10:01:15 and 10:01:15
            // to 10:02:15; the 3001 leg rings for 10 s, from 10:00:05 to 10:00:15.
            Assert.Equal(new[] { 5, 60, 60 }, writer.Saved.Select(c => c.CallDurationSeconds));
            Assert.Equal(10, writer.Saved[1].RingTimeSeconds);
        }

        [Fact]
        public void Sbc_BatchOfTwoAccountingStartPacketsIsReadToItsEnd()
        {
            var p = new QuataRo.Tariscope.Parser.Parsers.ParserSBC { ConnectionString = StandInConnectionString() };
            var errors = new List<ParserErrorEventArgs>();
            Prepare(p, errors);
            // Accounting-Request (code 4), length 26, zero authenticator, Acct-Status-Type Start.
            var packet = new byte[] { 4, 1, 0, 26 }.Concat(new byte[16]).Concat(new byte[] { 40, 6, 0, 0, 0, 1 }).ToArray();

            // Parsing runs on a worker task so that a parser stuck on the two back-to-back packets
            // fails the test after 10 seconds instead of hanging the run.
            var parse = System.Threading.Tasks.Task.Run(() => p.ParseBlock(packet.Concat(packet).ToArray()));

            Assert.True(parse.Wait(10000));
            Assert.Empty(errors);
        }
    }
}
