namespace QuataRo.Tariscope.Parser
{
    /// <summary>
    /// Byte-order helpers for binary CDR records, whose numbers arrive big-endian (network order).
    /// </summary>
    public static class AddressHelpers
    {
        /// <summary>
        /// Swaps the two bytes: 0x5604 gives 0x0456.
        /// </summary>
        public static ushort reverseByteOrder(ushort value)
        {
            return (ushort)((value >> 8) | (value << 8));
        }
    }
}
