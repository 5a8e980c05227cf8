// Plain stand-in for the SQL Server host: writes the TDS tokens of its answers (ENVCHANGE, INFO,
// LOGINACK, COLMETADATA and ROW of the kept rows, RETURNSTATUS, RETURNVALUE with NULL values, DONE).
using System;
using System.IO;
using System.Text;

namespace SqlServer
{
    internal sealed class TokenWriter
    {
        private MemoryStream _ms = new MemoryStream();

        public byte[] ToArray() => _ms.ToArray();

        public void Clear() => _ms = new MemoryStream();

        public void EnvChange(byte type, string newValue, string oldValue)
        {
            byte[] n = Encoding.Unicode.GetBytes(newValue), o = Encoding.Unicode.GetBytes(oldValue);
            Byte(0xE3);
            UShort(3 + n.Length + o.Length);
            Byte(type);
            Byte(newValue.Length); Bytes(n);
            Byte(oldValue.Length); Bytes(o);
        }

        public void EnvChangeBytes(byte type, byte[] newValue, byte[] oldValue)
        {
            Byte(0xE3);
            UShort(3 + newValue.Length + oldValue.Length);
            Byte(type);
            Byte(newValue.Length); Bytes(newValue);
            Byte(oldValue.Length); Bytes(oldValue);
        }

        public void Info(int number, byte state, byte severity, string message)
        {
            byte[] text = Encoding.Unicode.GetBytes(message);
            Byte(0xAB);
            UShort(4 + 1 + 1 + 2 + text.Length + 1 + 1 + 4);
            Int(number);
            Byte(state);
            Byte(severity);
            UShort(message.Length); Bytes(text);
            // Sent empty in this stub, whereas SQL Server puts its own server name in INFO tokens,
            // and the line number below is fixed at 1 rather than the line of the batch.
            Byte(0);   // server name
            Byte(0);   // procedure name
            Int(1);    // line number
        }

        public void LoginAck(string program, byte major, byte minor, ushort build)
        {
            byte[] name = Encoding.Unicode.GetBytes(program);
            Byte(0xAD);
            UShort(1 + 4 + 1 + name.Length + 4);
            Byte(1);                                    // SQL interface
            // Fixed whatever version the client asked for in LOGIN7, whereas SQL Server
            // acknowledges the TDS version it agrees on with that client.
            Bytes(new byte[] { 0x74, 0x00, 0x00, 0x04 }); // TDS 7.4
            Byte(program.Length); Bytes(name);
            Byte(major); Byte(minor); Byte(build >> 8); Byte(build);
        }

        public void ReturnStatus(int value)
        {
            Byte(0x79);
            Int(value);
        }

        // An output parameter handed back with its own type and a NULL value,
        // or, for a statement handle, an int.
        public void ReturnValue(ushort ordinal, RpcParameter parameter, int? handle)
        {
            byte[] name = Encoding.Unicode.GetBytes(parameter.Name);
            Byte(0xAC);
            UShort(ordinal);
            Byte(parameter.Name.Length); Bytes(name);
            Byte(0x01);     // output parameter
            Int(0);         // user type
            UShort(0x0001); // nullable
            if (handle.HasValue)
            {
                Bytes(new byte[] { 0x26, 4, 4 });
                Int(handle.Value);
                return;
            }
            Bytes(parameter.TypeInfo);
            Bytes(parameter.NullValue);
        }

        // Columns typed from their values: nvarchar(max), tinyint/smallint/int/bigint, bit,
        // uniqueidentifier, datetime2(7) and datetimeoffset(7), all nullable.
        public void ColMetadata(string[] names, Type[] types)
        {
            Byte(0x81);
            UShort(names.Length);
            for (int i = 0; i < names.Length; i++)
            {
                Int(0);         // user type
                UShort(0x0001); // nullable
                Type t = types[i];
                if (t == typeof(string))
                {
                    Bytes(new byte[] { 0xE7, 0xFF, 0xFF });
                    Bytes(TdsSession.Collation);
                }
                else if (t == typeof(bool)) Bytes(new byte[] { 0x68, 1 });
                else if (t == typeof(Guid)) Bytes(new byte[] { 0x24, 16 });
                else if (t == typeof(DateTime)) Bytes(new byte[] { 0x2A, 7 });
                else if (t == typeof(DateTimeOffset)) Bytes(new byte[] { 0x2B, 7 });
                else Bytes(new byte[] { 0x26, (byte)IntSize(t) });
                Byte(names[i].Length); Bytes(Encoding.Unicode.GetBytes(names[i]));
            }
        }

        // One row; each value already of its column's type, or null.
        public void Row(Type[] types, object[] values)
        {
            Byte(0xD1);
            for (int i = 0; i < values.Length; i++)
            {
                object v = values[i];
                Type t = types[i];
                if (t == typeof(string))
                {
                    if (v == null) { Bytes(BitConverter.GetBytes(ulong.MaxValue)); continue; }
                    byte[] text = Encoding.Unicode.GetBytes((string)v);
                    Bytes(BitConverter.GetBytes((ulong)text.Length));
                    if (text.Length > 0) { Int(text.Length); Bytes(text); }
                    Int(0);
                }
                else if (v == null) Byte(0);
                else if (v is bool b) { Byte(1); Byte(b ? 1 : 0); }
                else if (v is Guid g) { Byte(16); Bytes(g.ToByteArray()); }
                else if (v is DateTime d) { Byte(8); DateTime2(d); }
                else if (v is DateTimeOffset o)
                {
                    Byte(10);
                    DateTime2(o.UtcDateTime);
                    Bytes(BitConverter.GetBytes((short)o.Offset.TotalMinutes));
                }
                else
                {
                    int size = IntSize(t);
                    Byte(size);
                    Bytes(BitConverter.GetBytes(Convert.ToInt64(v)).AsSpan(0, size).ToArray());
                }
            }
        }

        private static int IntSize(Type t) => t == typeof(byte) ? 1 : t == typeof(short) ? 2 : t == typeof(long) ? 8 : 4;

        // time of day in 100 ns units (5 bytes), then days since 0001-01-01 (3 bytes)
        private void DateTime2(DateTime d)
        {
            Bytes(BitConverter.GetBytes(d.TimeOfDay.Ticks).AsSpan(0, 5).ToArray());
            Bytes(BitConverter.GetBytes(d.Date.Ticks / TimeSpan.TicksPerDay).AsSpan(0, 3).ToArray());
        }

        public void Done(byte token, ushort status, ushort command, long rows)
        {
            Byte(token);
            UShort(status);
            UShort(command);
            Bytes(BitConverter.GetBytes(rows));
        }

        private void Byte(int b) => _ms.WriteByte((byte)b);
        private void UShort(int v) { Byte(v); Byte(v >> 8); }
        private void Int(int v) => Bytes(BitConverter.GetBytes(v));
        private void Bytes(byte[] b) => _ms.Write(b, 0, b.Length);
    }
}
