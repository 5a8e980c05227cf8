/*
 * Lists the compression choices, with None as the zero default. Only None carries a
 * LocalizedDescription key.
 */
using QuataRo.FlowCollector.Configuration;
using System.ComponentModel;

namespace IPCollector
{
    [TypeConverter(typeof(EnumTypeConverter))]
    public enum CompressionMode
    {
        [LocalizedDescription("CompressionModeEnum_None")]
        None,

        Zip,

        Bzip,

        Zlib,
    }

}
