// Plain stand-in for the SQL Server host: reads the parts of a TDS RPC request that its
// answer needs (procedure, parameters with their types and values, which are output).
using System;
using System.Collections.Generic;
using System.Text;

namespace SqlServer
{
    internal sealed class RpcParameter
    {
        public string Name;
        public bool Output;
        public byte[] TypeInfo;
        public byte[] NullValue;
        public Type Type;      // the value's .NET type, from the parameter's TDS type; null for a type not read
        public object Value;   // null for NULL or a type not read
    }

    internal sealed class RpcRequest
    {
        public ushort ProcId;
        public string ProcName;
        public readonly List<RpcParameter> Parameters = new List<RpcParameter>();
        public bool MoreFollow;
    }

    internal sealed class RpcReader
    {
        private readonly byte[] _p;
        private int _at;

        public RpcReader(byte[] payload) => _p = payload;

        public int Remaining => _p.Length - _at;

        public void SkipAllHeaders()
        {
            if (_p.Length >= 4)
                _at = (int)BitConverter.ToUInt32(_p, 0);
        }

        public RpcRequest ReadRequest()
        {
            var request = new RpcRequest();
            // A payload that is cut short or malformed is not rejected here as it is by SQL
            // Server; the request keeps the parameters read so far and MoreFollow is false, so no
            // later batched request is answered.
            try
            {
                int nameLength = UShort();
                if (nameLength == 0xFFFF)
                    request.ProcId = (ushort)UShort();
                else
                    request.ProcName = Chars(nameLength);
                UShort(); // option flags
                while (_at < _p.Length)
                {
                    byte next = _p[_at];
                    if (next == 0xFF || next == 0xFE || next == 0x80)
                    {
                        _at++;
                        request.MoreFollow = true;
                        break;
                    }
                    RpcParameter parameter = ReadParameter();
                    if (parameter == null)
                        break; // a type this stand-in does not read: the rest is not looked at
                    request.Parameters.Add(parameter);
                }
            }
            catch (ArgumentException) { request.MoreFollow = false; }
            catch (IndexOutOfRangeException) { request.MoreFollow = false; }
            return request;
        }

        private RpcParameter ReadParameter()
        {
            var parameter = new RpcParameter { Name = Chars(_p[_at++]) };
            byte status = _p[_at++];
            parameter.Output = (status & 0x01) != 0;
            if ((status & 0x08) != 0)
                return null; // encrypted parameter
            int typeStart = _at;
            byte type = _p[_at++];
            switch (type)
            {
                // fixed length types
                case 0x1F: return Fixed(parameter, typeStart, 0);
                case 0x30: case 0x32: return Fixed(parameter, typeStart, 1);
                case 0x34: return Fixed(parameter, typeStart, 2);
                case 0x38: case 0x3A: case 0x3B: case 0x7A: return Fixed(parameter, typeStart, 4);
                case 0x3C: case 0x3D: case 0x3E: case 0x7F: return Fixed(parameter, typeStart, 8);
                // byte length types
                case 0x24: case 0x26: case 0x68: case 0x6D: case 0x6E: case 0x6F:
                case 0x2F: case 0x27: case 0x2D: case 0x25:
                    _at += 1;
                    return ByteLength(parameter, typeStart);
                case 0x37: case 0x3F: case 0x6A: case 0x6C:
                    _at += 3;
                    return ByteLength(parameter, typeStart);
                case 0x28:
                    return ByteLength(parameter, typeStart);
                case 0x29: case 0x2A: case 0x2B:
                    _at += 1;
                    return ByteLength(parameter, typeStart);
                // ushort length types, or PLP when their length is max
                case 0xA5: case 0xAD: case 0xA7: case 0xAF: case 0xE7: case 0xEF:
                {
                    int max = UShort();
                    if (type == 0xA7 || type == 0xAF || type == 0xE7 || type == 0xEF)
                        _at += 5;
                    parameter.TypeInfo = Slice(typeStart, _at);
                    if (max == 0xFFFF)
                    {
                        Decode(parameter, SkipPlp());
                        parameter.NullValue = PlpNull();
                    }
                    else
                    {
                        int length = UShort();
                        Decode(parameter, length == 0xFFFF ? null : Slice(_at, _at + length));
                        if (length != 0xFFFF) _at += length;
                        parameter.NullValue = new byte[] { 0xFF, 0xFF };
                    }
                    return parameter;
                }
                case 0xF1: // xml
                {
                    if ((_p[_at++] & 0x01) != 0)
                    {
                        _at += 1 + _p[_at] * 2;
                        _at += 1 + _p[_at] * 2;
                        _at += 2 + UShortAt(_at) * 2;
                    }
                    parameter.TypeInfo = Slice(typeStart, _at);
                    SkipPlp();
                    parameter.NullValue = PlpNull();
                    return parameter;
                }
                // long length types
                case 0x22: case 0x23: case 0x63: case 0x62:
                {
                    _at += 4;
                    if (type == 0x23 || type == 0x63)
                        _at += 5;
                    parameter.TypeInfo = Slice(typeStart, _at);
                    int length = BitConverter.ToInt32(_p, _at);
                    _at += 4;
                    if (length > 0) _at += length;
                    parameter.NullValue = type == 0x62 ? new byte[4] : new byte[] { 0xFF, 0xFF, 0xFF, 0xFF };
                    if (type != 0x62) parameter.Output = false; // not a legal output type
                    return parameter;
                }
                // SQL Server reads parameters of any valid type and the batched requests after
                // them. Here the caller stops at a type not listed above. MoreFollow stays false,
                // so AnswerRpc answers no later request in the same payload.
                default:
                    return null;
            }
        }

        private RpcParameter Fixed(RpcParameter parameter, int typeStart, int size)
        {
            parameter.TypeInfo = Slice(typeStart, _at);
            parameter.NullValue = new byte[size];
            Decode(parameter, size == 0 ? null : Slice(_at, _at + size));
            _at += size;
            return parameter;
        }

        private RpcParameter ByteLength(RpcParameter parameter, int typeStart)
        {
            parameter.TypeInfo = Slice(typeStart, _at);
            int length = _p[_at++];
            Decode(parameter, length == 0 || length == 0xFF ? null : Slice(_at, _at + length));
            if (length != 0xFF) _at += length;
            parameter.NullValue = new byte[] { 0 };
            return parameter;
        }

        // Skips a PLP value and hands back its bytes (null for NULL).
        private byte[] SkipPlp()
        {
            ulong total = BitConverter.ToUInt64(_p, _at);
            _at += 8;
            if (total == ulong.MaxValue)
                return null;
            var value = new List<byte>();
            while (true)
            {
                int chunk = (int)BitConverter.ToUInt32(_p, _at);
                _at += 4;
                if (chunk == 0)
                    return value.ToArray();
                value.AddRange(Slice(_at, _at + chunk));
                _at += chunk;
            }
        }

        // The value of the types that rows are kept in: integers, bit, uniqueidentifier, date,
        // datetime, datetime2, datetimeoffset and character strings; other types are left null.
        private static void Decode(RpcParameter parameter, byte[] v)
        {
            byte type = parameter.TypeInfo[0];
            switch (type)
            {
                case 0x30: case 0x34: case 0x38: case 0x7F: case 0x26:
                    int size = type == 0x26 ? parameter.TypeInfo[1] : type == 0x30 ? 1 : type == 0x34 ? 2 : type == 0x38 ? 4 : 8;
                    parameter.Type = size == 1 ? typeof(byte) : size == 2 ? typeof(short) : size == 4 ? typeof(int) : typeof(long);
                    if (v != null)
                        parameter.Value = size == 1 ? v[0] : size == 2 ? BitConverter.ToInt16(v) : size == 4 ? BitConverter.ToInt32(v) : (object)BitConverter.ToInt64(v);
                    break;
                case 0x32: case 0x68:
                    parameter.Type = typeof(bool);
                    if (v != null) parameter.Value = v[0] != 0;
                    break;
                case 0x24:
                    parameter.Type = typeof(Guid);
                    if (v != null) parameter.Value = new Guid(v);
                    break;
                case 0x28:
                    parameter.Type = typeof(DateTime);
                    if (v != null) parameter.Value = new DateTime(Days(v, 0) * TimeSpan.TicksPerDay);
                    break;
                case 0x6F: // datetime (days and 1/300 s since 1900) or smalldatetime (days and minutes)
                    parameter.Type = typeof(DateTime);
                    if (v != null)
                        parameter.Value = v.Length == 4
                            ? new DateTime(1900, 1, 1).AddDays(BitConverter.ToUInt16(v, 0)).AddMinutes(BitConverter.ToUInt16(v, 2))
                            : new DateTime(1900, 1, 1).AddDays(BitConverter.ToInt32(v, 0)).AddTicks(BitConverter.ToUInt32(v, 4) * TimeSpan.TicksPerSecond / 300);
                    break;
                case 0x2A:
                    parameter.Type = typeof(DateTime);
                    if (v != null) parameter.Value = DateTime2(v, parameter.TypeInfo[1], v.Length - 3);
                    break;
                case 0x2B:
                    parameter.Type = typeof(DateTimeOffset);
                    if (v != null)
                    {
                        var offset = TimeSpan.FromMinutes(BitConverter.ToInt16(v, v.Length - 2));
                        parameter.Value = new DateTimeOffset(DateTime2(v, parameter.TypeInfo[1], v.Length - 5).Ticks + offset.Ticks, offset);
                    }
                    break;
                case 0xE7: case 0xEF:
                    parameter.Type = typeof(string);
                    if (v != null) parameter.Value = Encoding.Unicode.GetString(v);
                    break;
                case 0xA7: case 0xAF:
                    parameter.Type = typeof(string);
                    if (v != null) parameter.Value = Encoding.Latin1.GetString(v);
                    break;
            }
        }

        private static long Days(byte[] v, int at) => v[at] | (v[at + 1] << 8) | (v[at + 2] << 16);

        // time (in units of 10^-scale seconds) followed by the date
        private static DateTime DateTime2(byte[] v, int scale, int timeLength)
        {
            long time = 0;
            for (int i = timeLength - 1; i >= 0; i--)
                time = (time << 8) | v[i];
            for (int i = scale; i < 7; i++)
                time *= 10;
            return new DateTime(Days(v, timeLength) * TimeSpan.TicksPerDay + time);
        }

        private static byte[] PlpNull() => new byte[] { 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF };

        private byte[] Slice(int from, int to) => _p.AsSpan(from, to - from).ToArray();

        private int UShortAt(int at) => _p[at] | (_p[at + 1] << 8);

        private int UShort()
        {
            int v = UShortAt(_at);
            _at += 2;
            return v;
        }

        private string Chars(int count)
        {
            string s = Encoding.Unicode.GetString(_p, _at, count * 2);
            _at += count * 2;
            return s;
        }
    }
}
