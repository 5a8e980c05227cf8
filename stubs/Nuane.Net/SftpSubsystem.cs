// Small replacement of the Nuane.Net library (not served by NuGet): the SFTP protocol (version 3)
// spoken on one SSH channel, serving a local folder as "/". Used by SftpServer.
using System;
using System.Buffers.Binary;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using System.Threading.Tasks;

namespace Nuane.Net
{
    internal class SftpSubsystem
    {
        private const byte FXP_INIT = 1, FXP_VERSION = 2, FXP_OPEN = 3, FXP_CLOSE = 4, FXP_READ = 5, FXP_WRITE = 6,
            FXP_LSTAT = 7, FXP_FSTAT = 8, FXP_SETSTAT = 9, FXP_FSETSTAT = 10, FXP_OPENDIR = 11, FXP_READDIR = 12,
            FXP_REMOVE = 13, FXP_MKDIR = 14, FXP_RMDIR = 15, FXP_REALPATH = 16, FXP_STAT = 17, FXP_RENAME = 18,
            FXP_STATUS = 101, FXP_HANDLE = 102, FXP_DATA = 103, FXP_NAME = 104, FXP_ATTRS = 105;
        private const uint FX_OK = 0, FX_EOF = 1, FX_NO_SUCH_FILE = 2, FX_PERMISSION_DENIED = 3, FX_FAILURE = 4, FX_OP_UNSUPPORTED = 8;
        private const uint ATTR_SIZE = 1, ATTR_PERMISSIONS = 4, ATTR_ACMODTIME = 8;
        private const uint FXF_READ = 1, FXF_WRITE = 2, FXF_APPEND = 4, FXF_CREAT = 8, FXF_TRUNC = 0x10, FXF_EXCL = 0x20;

        private readonly Stream _stream;
        private readonly string _root;
        private readonly Dictionary<string, object> _handles = new Dictionary<string, object>();
        private int _nextHandle;

        public SftpSubsystem(Stream stream, string rootPath)
        {
            _stream = stream;
            _root = Path.GetFullPath(rootPath);
        }

        public async Task RunAsync()
        {
            try
            {
                while (true)
                {
                    var header = await ReadExactly(4).ConfigureAwait(false);
                    if (header == null) return;
                    int length = (int)BinaryPrimitives.ReadUInt32BigEndian(header);
                    var packet = await ReadExactly(length).ConfigureAwait(false);
                    if (packet == null) return;
                    var reply = Handle(new Reader(packet));
                    if (reply != null)
                    {
                        await _stream.WriteAsync(reply, 0, reply.Length).ConfigureAwait(false);
                        await _stream.FlushAsync().ConfigureAwait(false);
                    }
                }
            }
            finally
            {
                foreach (var handle in _handles.Values.OfType<IDisposable>()) handle.Dispose();
                _handles.Clear();
            }
        }

        private async Task<byte[]> ReadExactly(int count)
        {
            var buffer = new byte[count];
            int read = 0;
            while (read < count)
            {
                int n = await _stream.ReadAsync(buffer, read, count - read).ConfigureAwait(false);
                if (n == 0) return null;
                read += n;
            }
            return buffer;
        }

        private byte[] Handle(Reader r)
        {
            byte type = r.Byte();
            if (type == FXP_INIT)
                return new Writer(FXP_VERSION).UInt32(3).ToPacket();
            uint id = r.UInt32();
            try
            {
                switch (type)
                {
                    case FXP_REALPATH:
                        {
                            var virtualPath = Normalize(r.String());
                            var full = ToLocal(virtualPath);
                            return new Writer(FXP_NAME).UInt32(id).UInt32(1).String(virtualPath).String(virtualPath)
                                .Attrs(Directory.Exists(full) ? new DirectoryInfo(full) : (FileSystemInfo)new FileInfo(full)).ToPacket();
                        }
                    case FXP_STAT:
                    case FXP_LSTAT:
                        {
                            var full = ToLocal(r.String());
                            FileSystemInfo info = Directory.Exists(full) ? new DirectoryInfo(full) : (FileSystemInfo)new FileInfo(full);
                            if (!info.Exists) return Status(id, FX_NO_SUCH_FILE, "No such file");
                            return new Writer(FXP_ATTRS).UInt32(id).Attrs(info).ToPacket();
                        }
                    case FXP_FSTAT:
                        {
                            if (!(GetHandle(r.String()) is FileStream fs)) return Status(id, FX_FAILURE, "Invalid handle");
                            return new Writer(FXP_ATTRS).UInt32(id).Attrs(new FileInfo(fs.Name)).ToPacket();
                        }
                    case FXP_SETSTAT:
                    case FXP_FSETSTAT:
                        // The attribute block of the request is neither read nor applied, yet the
                        // reply is OK. In SFTP version 3 these requests set a file's size,
                        // permissions or times.
                        return Status(id, FX_OK, "OK");
                    case FXP_OPEN:
                        {
                            var full = ToLocal(r.String());
                            uint flags = r.UInt32();
                            FileMode mode;
                            if ((flags & FXF_CREAT) != 0)
                                mode = (flags & FXF_EXCL) != 0 ? FileMode.CreateNew : (flags & FXF_TRUNC) != 0 ? FileMode.Create : FileMode.OpenOrCreate;
                            else
                                mode = (flags & FXF_TRUNC) != 0 ? FileMode.Truncate : FileMode.Open;
                            var access = (flags & FXF_WRITE) != 0 ? ((flags & FXF_READ) != 0 ? FileAccess.ReadWrite : FileAccess.Write) : FileAccess.Read;
                            var stream = new FileStream(full, mode, access, FileShare.ReadWrite);
                            if ((flags & FXF_APPEND) != 0) stream.Seek(0, SeekOrigin.End);
                            return HandleReply(id, stream);
                        }
                    case FXP_OPENDIR:
                        {
                            var full = ToLocal(r.String());
                            if (!Directory.Exists(full)) return Status(id, FX_NO_SUCH_FILE, "No such directory");
                            var entries = new Queue<FileSystemInfo>(new DirectoryInfo(full).EnumerateFileSystemInfos());
                            return HandleReply(id, entries);
                        }
                    case FXP_READDIR:
                        {
                            if (!(GetHandle(r.String()) is Queue<FileSystemInfo> entries)) return Status(id, FX_FAILURE, "Invalid handle");
                            if (entries.Count == 0) return Status(id, FX_EOF, "End of directory");
                            var batch = new List<FileSystemInfo>();
                            while (entries.Count > 0 && batch.Count < 100) batch.Add(entries.Dequeue());
                            var w = new Writer(FXP_NAME).UInt32(id).UInt32((uint)batch.Count);
                            foreach (var info in batch) w.String(info.Name).String(LongName(info)).Attrs(info);
                            return w.ToPacket();
                        }
                    case FXP_READ:
                        {
                            var handle = GetHandle(r.String());
                            ulong offset = r.UInt64();
                            uint length = Math.Min(r.UInt32(), 65536u);
                            if (!(handle is FileStream fs)) return Status(id, FX_FAILURE, "Invalid handle");
                            fs.Position = (long)offset;
                            var data = new byte[length];
                            int n = fs.Read(data, 0, data.Length);
                            if (n == 0) return Status(id, FX_EOF, "End of file");
                            return new Writer(FXP_DATA).UInt32(id).Bytes(data, n).ToPacket();
                        }
                    case FXP_WRITE:
                        {
                            var handle = GetHandle(r.String());
                            ulong offset = r.UInt64();
                            var data = r.Data();
                            if (!(handle is FileStream fs)) return Status(id, FX_FAILURE, "Invalid handle");
                            fs.Position = (long)offset;
                            fs.Write(data, 0, data.Length);
                            return Status(id, FX_OK, "OK");
                        }
                    case FXP_CLOSE:
                        {
                            var key = r.String();
                            if (_handles.TryGetValue(key, out var handle))
                            {
                                (handle as IDisposable)?.Dispose();
                                _handles.Remove(key);
                                return Status(id, FX_OK, "OK");
                            }
                            return Status(id, FX_FAILURE, "Invalid handle");
                        }
                    case FXP_REMOVE:
                        {
                            var full = ToLocal(r.String());
                            if (!File.Exists(full)) return Status(id, FX_NO_SUCH_FILE, "No such file");
                            File.Delete(full);
                            return Status(id, FX_OK, "OK");
                        }
                    case FXP_MKDIR:
                        Directory.CreateDirectory(ToLocal(r.String()));
                        return Status(id, FX_OK, "OK");
                    case FXP_RMDIR:
                        Directory.Delete(ToLocal(r.String()));
                        return Status(id, FX_OK, "OK");
                    case FXP_RENAME:
                        {
                            var from = ToLocal(r.String());
                            var to = ToLocal(r.String());
                            if (Directory.Exists(from)) Directory.Move(from, to);
                            else File.Move(from, to);
                            return Status(id, FX_OK, "OK");
                        }
                    default:
                        // READLINK, SYMLINK and extended requests end here, though SFTP version 3
                        // defines the first two.
                        return Status(id, FX_OP_UNSUPPORTED, "Operation not supported");
                }
            }
            catch (UnauthorizedAccessException ex)
            {
                return Status(id, FX_PERMISSION_DENIED, ex.Message);
            }
            catch (FileNotFoundException ex)
            {
                return Status(id, FX_NO_SUCH_FILE, ex.Message);
            }
            catch (DirectoryNotFoundException ex)
            {
                return Status(id, FX_NO_SUCH_FILE, ex.Message);
            }
            catch (Exception ex)
            {
                return Status(id, FX_FAILURE, ex.Message);
            }
        }

        private byte[] HandleReply(uint id, object handle)
        {
            var key = (++_nextHandle).ToString();
            _handles[key] = handle;
            return new Writer(FXP_HANDLE).UInt32(id).String(key).ToPacket();
        }

        private object GetHandle(string key)
        {
            return _handles.TryGetValue(key, out var handle) ? handle : null;
        }

        private static byte[] Status(uint id, uint code, string message)
        {
            return new Writer(FXP_STATUS).UInt32(id).UInt32(code).String(message).String("en").ToPacket();
        }

        /// <summary>Makes an absolute virtual path; ".." never climbs above "/".</summary>
        private static string Normalize(string path)
        {
            var parts = new List<string>();
            foreach (var part in (path ?? string.Empty).Replace('\\', '/').Split('/'))
            {
                if (part.Length == 0 || part == ".") continue;
                if (part == "..")
                {
                    if (parts.Count > 0) parts.RemoveAt(parts.Count - 1);
                    continue;
                }
                parts.Add(part);
            }
            return "/" + string.Join("/", parts);
        }

        private string ToLocal(string path)
        {
            var relative = Normalize(path).TrimStart('/');
            return relative.Length == 0 ? _root : Path.Combine(_root, relative.Replace('/', Path.DirectorySeparatorChar));
        }

        private static string LongName(FileSystemInfo info)
        {
            long size = info is FileInfo f ? f.Length : 0;
            return $"{(info is DirectoryInfo ? "drwxr-xr-x" : "-rw-r--r--")} 1 owner group {size,12} {info.LastWriteTime:MMM dd HH:mm} {info.Name}";
        }

        private class Reader
        {
            private readonly byte[] _data;
            private int _pos;

            public Reader(byte[] data)
            {
                _data = data;
            }

            public byte Byte() => _data[_pos++];

            public uint UInt32()
            {
                var v = BinaryPrimitives.ReadUInt32BigEndian(_data.AsSpan(_pos));
                _pos += 4;
                return v;
            }

            public ulong UInt64()
            {
                var v = BinaryPrimitives.ReadUInt64BigEndian(_data.AsSpan(_pos));
                _pos += 8;
                return v;
            }

            public byte[] Data()
            {
                int n = (int)UInt32();
                var v = _data.AsSpan(_pos, n).ToArray();
                _pos += n;
                return v;
            }

            public string String() => Encoding.UTF8.GetString(Data());
        }

        private class Writer
        {
            private readonly MemoryStream _ms = new MemoryStream();

            public Writer(byte type)
            {
                _ms.Write(new byte[4], 0, 4);
                _ms.WriteByte(type);
            }

            public Writer UInt32(uint value)
            {
                Span<byte> b = stackalloc byte[4];
                BinaryPrimitives.WriteUInt32BigEndian(b, value);
                _ms.Write(b);
                return this;
            }

            public Writer UInt64(ulong value)
            {
                Span<byte> b = stackalloc byte[8];
                BinaryPrimitives.WriteUInt64BigEndian(b, value);
                _ms.Write(b);
                return this;
            }

            public Writer Bytes(byte[] data, int count)
            {
                UInt32((uint)count);
                _ms.Write(data, 0, count);
                return this;
            }

            public Writer String(string value)
            {
                var b = Encoding.UTF8.GetBytes(value ?? string.Empty);
                return Bytes(b, b.Length);
            }

            public Writer Attrs(FileSystemInfo info)
            {
                if (!info.Exists) return UInt32(0);
                bool isDir = info is DirectoryInfo;
                UInt32(ATTR_SIZE | ATTR_PERMISSIONS | ATTR_ACMODTIME);
                UInt64(isDir ? 0 : (ulong)((FileInfo)info).Length);
                // The mode depends only on whether the entry is a folder, whatever the file's real
                // permissions, and user and group ids are never sent.
                UInt32(isDir ? 0x41EDu : 0x81A4u); // drwxr-xr-x / -rw-r--r--
                UInt32((uint)new DateTimeOffset(info.LastAccessTimeUtc).ToUnixTimeSeconds());
                return UInt32((uint)new DateTimeOffset(info.LastWriteTimeUtc).ToUnixTimeSeconds());
            }

            public byte[] ToPacket()
            {
                var packet = _ms.ToArray();
                BinaryPrimitives.WriteUInt32BigEndian(packet, (uint)(packet.Length - 4));
                return packet;
            }
        }
    }
}
