// Plain stand-in for the SQL Server host: one client connection speaking TDS 7.4.
// PRELOGIN, LOGIN7, attention and transaction manager requests are answered; SQL batches and
// sp_executesql run on the kept rows (Database); every other RPC gets an empty result
// (DONE with a row count of 0).
using System;
using System.IO;
using System.Linq;
using System.Net.Sockets;
using System.Text;

namespace SqlServer
{
    internal sealed class TdsSession
    {
        // packet types
        private const byte SqlBatch = 0x01, Rpc = 0x03, Reply = 0x04, Attention = 0x06,
            TransactionManager = 0x0E, Login7 = 0x10, PreLogin = 0x12;
        // packet status bits
        private const byte EndOfMessage = 0x01, IgnoreMessage = 0x02, ResetConnection = 0x08, ResetConnectionSkipTran = 0x10;
        // encryption option values of PRELOGIN
        private const byte EncryptOff = 0x00, EncryptOn = 0x01, EncryptNotSup = 0x02, EncryptReq = 0x03;
        // DONE status bits
        private const ushort DoneFinal = 0x00, DoneMore = 0x01, DoneCount = 0x10, DoneAttn = 0x20;

        // SQL_Latin1_General_CP1_CI_AS
        internal static readonly byte[] Collation = { 0x09, 0x04, 0xD0, 0x00, 0x34 };

        private readonly TcpClient _client;
        private readonly ushort _spid;
        private readonly Database _database;
        private Stream _stream;
        private int _packetSize = 4096;
        private int _loginPacketSize;
        private byte _packetId;
        private long _nextTransaction;
        private byte[] _transaction;   // descriptor of the open transaction, null when none
        private int _nextHandle;

        public TdsSession(TcpClient client, ushort spid, Database database)
        {
            _client = client;
            _spid = spid;
            _database = database;
        }

        public void Run()
        {
            // Unlike SQL Server, which reports a failed statement to the client in an ERROR token,
            // an exception from a statement or a malformed packet ends the connection here with no
            // ERROR token. Only the message is written to the console.
            try
            {
                using (_client)
                {
                    _client.NoDelay = true;
                    _stream = _client.GetStream();
                    while (ReadMessage(out byte type, out byte status, out byte[] payload))
                    {
                        if ((status & IgnoreMessage) != 0)
                            continue;
                        var w = new TokenWriter();
                        // Only the ENVCHANGE that acknowledges the reset is sent. Nothing of the
                        // session is reset, and an open transaction is kept, unlike SQL Server,
                        // which resets the session state before it handles the request.
                        if ((status & (ResetConnection | ResetConnectionSkipTran)) != 0)
                            w.EnvChangeBytes(18, Array.Empty<byte>(), Array.Empty<byte>());
                        switch (type)
                        {
                            case PreLogin:
                                if (!AnswerPreLogin(payload))
                                    return;
                                continue;
                            case Login7:
                                AnswerLogin(payload, w);
                                break;
                            case SqlBatch:
                                int text = (int)BitConverter.ToUInt32(payload, 0); // after ALL_HEADERS
                                _database.Execute(Encoding.Unicode.GetString(payload, text, payload.Length - text), Array.Empty<RpcParameter>(), w, 0xFD);
                                break;
                            case Rpc:
                                AnswerRpc(payload, w);
                                break;
                            case Attention:
                                w.Done(0xFD, DoneAttn, 0, 0);
                                break;
                            case TransactionManager:
                                AnswerTransaction(payload, w);
                                break;
                            default:
                                w.Done(0xFD, DoneFinal, 0, 0);
                                break;
                        }
                        Send(Reply, w.ToArray());
                        if (_loginPacketSize != 0)
                        {
                            _packetSize = _loginPacketSize; // the login answer went out in the old size
                            _loginPacketSize = 0;
                        }
                    }
                }
            }
            catch (IOException) { }
            catch (SocketException) { }
            catch (ObjectDisposedException) { }
            catch (Exception ex)
            {
                Console.Error.WriteLine("connection " + _spid + ": " + ex.Message);
            }
        }

        // ---- PRELOGIN -------------------------------------------------------------

        private bool AnswerPreLogin(byte[] payload)
        {
            byte clientEncrypt = EncryptOff;
            for (int i = 0; i < payload.Length && payload[i] != 0xFF; i += 5)
            {
                int offset = (payload[i + 1] << 8) | payload[i + 2];
                int length = (payload[i + 3] << 8) | payload[i + 4];
                if (payload[i] == 0x01 && length > 0 && offset < payload.Length)
                    clientEncrypt = payload[offset];
            }
            // A client that asks for encryption gets TLS for the whole connection;
            // any other client gets none (no login-only encryption).
            bool tls = clientEncrypt == EncryptOn || clientEncrypt == EncryptReq;
            byte[][] options =
            {
                new byte[] { 16, 0, 0x03, 0xE8, 0, 0 },          // VERSION 16.0.1000
                new[] { tls ? EncryptOn : EncryptNotSup },       // ENCRYPTION
                new byte[] { 0 },                                // INSTOPT
                Array.Empty<byte>(),                             // THREADID
                new byte[] { 0 },                                // MARS off
            };
            var ms = new MemoryStream();
            int dataOffset = options.Length * 5 + 1;
            for (int i = 0; i < options.Length; i++)
            {
                ms.WriteByte((byte)i);
                ms.WriteByte((byte)(dataOffset >> 8));
                ms.WriteByte((byte)dataOffset);
                ms.WriteByte((byte)(options[i].Length >> 8));
                ms.WriteByte((byte)options[i].Length);
                dataOffset += options[i].Length;
            }
            ms.WriteByte(0xFF);
            foreach (byte[] option in options)
                ms.Write(option, 0, option.Length);
            Send(Reply, ms.ToArray());
            if (tls)
                _stream = TdsTls.Authenticate(_stream);
            return true;
        }

        // ---- LOGIN7 ---------------------------------------------------------------

        private void AnswerLogin(byte[] p, TokenWriter w)
        {
            // No user name or password is read, so every LOGIN7 is accepted. SQL Server checks the
            // credentials and answers a failed login with an error token.
            int requested = BitConverter.ToInt32(p, 8);
            string database = LoginString(p, 68);
            string language = LoginString(p, 64);
            if (database.Length == 0) database = "master";
            if (language.Length == 0) language = "us_english";
            int packetSize = requested <= 0 ? 4096 : Math.Clamp(requested, 512, 32767);

            w.EnvChange(1, database, "master");
            w.Info(5701, 2, 0, "Changed database context to '" + database + "'.");
            w.EnvChangeBytes(7, Collation, Array.Empty<byte>());
            w.EnvChange(2, language, "");
            w.Info(5703, 1, 0, "Changed language setting to " + language + ".");
            w.LoginAck("Microsoft SQL Server", 16, 0, 1000);
            w.EnvChange(4, packetSize.ToString(), _packetSize.ToString());
            w.Done(0xFD, DoneFinal, 0, 0);
            _loginPacketSize = packetSize;
        }

        private static string LoginString(byte[] p, int at)
        {
            int offset = BitConverter.ToUInt16(p, at);
            int chars = BitConverter.ToUInt16(p, at + 2);
            if (chars == 0 || offset + chars * 2 > p.Length)
                return "";
            return Encoding.Unicode.GetString(p, offset, chars * 2);
        }

        // ---- RPC ------------------------------------------------------------------

        private void AnswerRpc(byte[] p, TokenWriter w)
        {
            var r = new RpcReader(p);
            r.SkipAllHeaders();
            while (true)
            {
                RpcRequest request = r.ReadRequest();
                // sp_executesql: the statement, the parameters' declarations, then their values
                if ((request.ProcId == 10 || string.Equals(request.ProcName, "sp_executesql", StringComparison.OrdinalIgnoreCase))
                    && request.Parameters.Count > 0 && request.Parameters[0].Value is string statement)
                    _database.Execute(statement, request.Parameters.Skip(2), w, 0xFF);
                else
                    w.Done(0xFF, (ushort)(DoneCount | DoneMore), 0, 0);
                w.ReturnStatus(0);
                int ordinal = 0;
                foreach (RpcParameter parameter in request.Parameters)
                {
                    if (parameter.Output)
                    {
                        // sp_prepare and sp_prepexec hand back the handle of the prepared statement
                        bool handle = ordinal == 0 && (request.ProcId == 11 || request.ProcId == 13);
                        w.ReturnValue((ushort)ordinal, parameter, handle ? ++_nextHandle : (int?)null);
                    }
                    ordinal++;
                }
                bool more = request.MoreFollow && r.Remaining > 0;
                w.Done(0xFE, more ? DoneMore : DoneFinal, 0xE0, 0);
                if (!more)
                    break;
            }
        }

        // ---- transaction manager request ----------------------------------------

        private void AnswerTransaction(byte[] p, TokenWriter w)
        {
            int at = (int)BitConverter.ToUInt32(p, 0);
            ushort request = BitConverter.ToUInt16(p, at);
            switch (request)
            {
                case 5: // TM_BEGIN_XACT
                    BeginTransaction(w);
                    break;
                case 7: // TM_COMMIT_XACT
                case 8: // TM_ROLLBACK_XACT
                    int nameChars = p.Length > at + 2 ? p[at + 2] : 0;
                    if (request == 8 && nameChars > 0)
                        break; // rollback to a savepoint: the transaction goes on
                    // A commit or rollback with no open transaction is not refused as it is by SQL
                    // Server; it gets an ENVCHANGE with an all-zero old descriptor.
                    byte[] old = _transaction ?? new byte[8];
                    _transaction = null;
                    w.EnvChangeBytes((byte)(request == 7 ? 9 : 10), Array.Empty<byte>(), old);
                    // a commit or rollback may ask for a new transaction at once
                    int flagsAt = at + 3 + nameChars * 2;
                    if (flagsAt < p.Length && (p[flagsAt] & 0x01) != 0)
                        BeginTransaction(w);
                    break;
            }
            w.Done(0xFD, DoneFinal, 0, 0);
        }

        private void BeginTransaction(TokenWriter w)
        {
            _transaction = BitConverter.GetBytes(++_nextTransaction + ((long)_spid << 32));
            w.EnvChangeBytes(8, _transaction, Array.Empty<byte>());
        }

        // ---- packets --------------------------------------------------------------

        private bool ReadMessage(out byte type, out byte status, out byte[] payload)
        {
            type = 0;
            status = 0;
            payload = null;
            var header = new byte[8];
            var message = new MemoryStream();
            bool first = true;
            while (true)
            {
                if (!ReadExactly(header, 8))
                    return false;
                int length = (header[2] << 8) | header[3];
                if (length < 8 || header[0] > PreLogin)
                    throw new InvalidDataException("not a TDS 7 packet (TDS 8 strict encryption is not served)");
                var body = new byte[length - 8];
                if (!ReadExactly(body, body.Length))
                    return false;
                if (first)
                {
                    type = header[0];
                    status = header[1];
                    first = false;
                }
                message.Write(body, 0, body.Length);
                if ((header[1] & EndOfMessage) != 0)
                    break;
            }
            payload = message.ToArray();
            return true;
        }

        private bool ReadExactly(byte[] buffer, int count)
        {
            int read = 0;
            while (read < count)
            {
                int n = _stream.Read(buffer, read, count - read);
                if (n == 0)
                    return false;
                read += n;
            }
            return true;
        }

        private void Send(byte type, byte[] payload)
        {
            int room = _packetSize - 8;
            int offset = 0;
            do
            {
                int n = Math.Min(room, payload.Length - offset);
                bool last = offset + n == payload.Length;
                var packet = new byte[n + 8];
                packet[0] = type;
                packet[1] = last ? EndOfMessage : (byte)0;
                packet[2] = (byte)((n + 8) >> 8);
                packet[3] = (byte)(n + 8);
                packet[4] = (byte)(_spid >> 8);
                packet[5] = (byte)_spid;
                packet[6] = ++_packetId;
                Buffer.BlockCopy(payload, offset, packet, 8, n);
                _stream.Write(packet, 0, packet.Length);
                offset += n;
            } while (offset < payload.Length);
            _stream.Flush();
        }
    }
}
