/*
 * Declares an eight-byte struct with two unsigned integers: version, then address type.
 */
using System.Runtime.InteropServices;

namespace QuataRo.FlowCollector.Protocols.Sflow.Structures
{
    /// <summary>
    /// Pack = 1 keeps the two fields adjacent with no padding between them.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Pack = 1)]
    struct sFlowTestHeader
    {
        public uint version;
        public uint addressType;
    }
}
