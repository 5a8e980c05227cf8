// Plain stand-in for the SQL Server host: writes the TDS tokens of its empty answers
// (ENVCHANGE, INFO, LOGINACK, RETURNSTATUS, RETURNVALUE with NULL values, DONE). No data of its own.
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
