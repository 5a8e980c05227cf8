/*
 * Holds two unpadded 16-bit fields in a fixed order: template id, then field count.
 */
namespace Structures
{
    using System;
    using System.Runtime.InteropServices;

    [StructLayout(LayoutKind.Sequential, Pack = 1)]
    public struct V9TemplateHeader
    {
        public UInt16 templateId;
        public UInt16 fieldCount;
    }
}
