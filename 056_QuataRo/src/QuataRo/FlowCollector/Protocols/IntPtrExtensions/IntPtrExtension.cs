using System;
using System.Runtime.InteropServices;

namespace QuataRo.FlowCollector.Protocols.IntPtrExtensions
{
    /// <summary>
    /// Reading packet buffers through a pointer: structures in buffer byte order, raw bytes, and
    /// moving the pointer on.
    /// </summary>
    public static class IntPtrExtension
    {
        public static T ElementAt<T>(this IntPtr ptr) where T : struct
        {
            return (T)Marshal.PtrToStructure(ptr, typeof(T));
        }

        public static IntPtr Increment<T>(this IntPtr ptr) where T : struct
        {
            return ptr.Increment(Marshal.SizeOf(typeof(T)));
        }

        public static IntPtr Increment(this IntPtr ptr, int bytes)
        {
            return new IntPtr(ptr.ToInt64() + bytes);
        }

        public static byte[] ReadBytes(this IntPtr ptr, int length)
        {
            byte[] data = new byte[length];
            Marshal.Copy(ptr, data, 0, length);
            return data;
        }
    }
}
