namespace QuataRo.FlowCollector.Shared.Sys
{
    /// <summary>
    /// Swaps the bytes of a value read in network byte order into host order and back.
    /// </summary>
    public static class ByteOrder
    {
        public static ushort reverseByteOrder(this ushort value)
        {
            return (ushort)((value >> 8) | (value << 8));
        }

        public static uint reverseByteOrder(this uint value)
        {
            return (value >> 24) | ((value >> 8) & 0xFF00) | ((value << 8) & 0xFF0000) | (value << 24);
        }
    }
}
