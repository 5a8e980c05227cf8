using System.Collections.Generic;

namespace QuataRo.FlowCollector.Management
{
    /// <summary>
    /// A NetFlow v9/IPFIX template saved as XML in the collector's templates folder: the fields
    /// of its records in order. The storage applet offers each file there as a field preset.
    /// </summary>
    public class V9Template
    {
        public ushort TemplateId { get; set; }

        public List<V9TemplateField> fields { get; set; } = new List<V9TemplateField>();
    }

    /// <summary>One field of a template: its type number and its length in bytes.</summary>
    public class V9TemplateField
    {
        public ushort Type { get; set; }

        public ushort Length { get; set; }
    }
}
