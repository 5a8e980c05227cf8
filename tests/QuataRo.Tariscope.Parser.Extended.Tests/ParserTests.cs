using System;
using System.Collections.Generic;
using System.Data.Common;
using System.Linq;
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
        private readonly CallsController _real;
        public readonly List<CallItem> Saved = new List<CallItem>();

        public RecordingCallsController(ParserBase parser) { _real = new CallsController(null, parser); }

        public CallItem CreateCall() => _real.CreateCall();
        public void Save(CallItem newCall, Action<SqlConnection> saveExtendedAction = null) { Saved.Add(newCall); newCall.ID = Saved.Count; }
        public void SaveAsync(CallItem newCall, Action<SqlConnection> saveExtendedAction = null, Action[] afterAddAction = null) => Save(newCall);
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

        private static byte[] Tlv(ushort tag, params byte[] value)
        {
            return new[] { (byte)(tag >> 8), (byte)tag, (byte)(value.Length >> 8), (byte)value.Length }.Concat(value).ToArray();
        }

        private static byte[] U32(uint v) => new[] { (byte)(v >> 24), (byte)(v >> 16), (byte)(v >> 8), (byte)v };
        private static byte[] U16(ushort v) => new[] { (byte)(v >> 8), (byte)v };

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
            p.ParseBlock(EndOfCall(Tlv(4008, U16(1)), Tlv(4008, U16(1))));

            var c = Assert.Single(writer.Saved);
            Assert.Equal(DateTimeOffset.FromUnixTimeSeconds(answer).LocalDateTime, c.CallDateTime);
            Assert.Equal(208, c.CallDurationSeconds);
            Assert.Equal(10, c.RingTimeSeconds);
            Assert.Equal(CallDirection.Transit, c.CallDirection);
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
            string good = "201 5 00:02:30 10:00 15/03/24 O 5551234".PadRight(70);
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
    }
}
