// Plain stand-in for the SQL Server host: reads the parts of a TDS RPC request that its
// empty answer needs (procedure, which parameters are output and their types). No data of its own.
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
                        SkipPlp();
                        parameter.NullValue = PlpNull();
                    }
                    else
                    {
                        int length = UShort();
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
                default:
                    return null;
            }
        }

        private RpcParameter Fixed(RpcParameter parameter, int typeStart, int size)
        {
            parameter.TypeInfo = Slice(typeStart, _at);
            parameter.NullValue = new byte[size];
            _at += size;
            return parameter;
        }

        private RpcParameter ByteLength(RpcParameter parameter, int typeStart)
        {
            parameter.TypeInfo = Slice(typeStart, _at);
            int length = _p[_at++];
            if (length != 0xFF) _at += length;
            parameter.NullValue = new byte[] { 0 };
            return parameter;
        }

        private void SkipPlp()
        {
            ulong total = BitConverter.ToUInt64(_p, _at);
            _at += 8;
            if (total == ulong.MaxValue)
                return;
            while (true)
            {
                int chunk = (int)BitConverter.ToUInt32(_p, _at);
                _at += 4;
                if (chunk == 0)
                    return;
                _at += chunk;
            }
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
