using System;
using System.Runtime.InteropServices;

namespace IntPtrExtensions
{
    /// <summary>
    /// Pointer arithmetic and reads over a pinned binary CDR buffer. Numbers are read big-endian
    /// (network order), as the binary records carry them.
    /// </summary>
    public static class PointerExtensions
    {
        public static IntPtr Increment(this IntPtr pointer, int bytes)
        {
            return new IntPtr(pointer.ToInt64() + bytes);
        }

        /// <summary>
        /// Moves past one T, e.g. past a record header.
        /// </summary>
        public static IntPtr Increment<T>(this IntPtr pointer) where T : struct
        {
            return pointer.Increment(Marshal.SizeOf(typeof(T)));
        }

        /// <summary>
        /// The T laid out at the pointer, as it is in memory (no byte swapping).
        /// </summary>
        public static T ElementAt<T>(this IntPtr pointer) where T : struct
        {
            return Marshal.PtrToStructure<T>(pointer);
        }

        public static byte[] ReadBytes(this IntPtr pointer, int length)
        {
            byte[] result = new byte[length];
            Marshal.Copy(pointer, result, 0, length);
            return result;
        }

        /// <summary>
        /// A big-endian number of length bytes (at most 2).
        /// </summary>
        public static ushort ReadUInt16(this IntPtr pointer, int length)
        {
            return (ushort)ReadBigEndian(pointer, length);
        }

        /// <summary>
        /// A big-endian number of length bytes (at most 4).
        /// </summary>
        public static uint ReadUInt32(this IntPtr pointer, int length)
        {
            return (uint)ReadBigEndian(pointer, length);
        }

        private static ulong ReadBigEndian(IntPtr pointer, int length)
        {
            ulong value = 0;
            for (int i = 0; i < length; i++)
            {
                value = (value << 8) | Marshal.ReadByte(pointer, i);
            }
            return value;
        }
    }
}
