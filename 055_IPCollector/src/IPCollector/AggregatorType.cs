/*
 * Lists the aggregator kinds. None comes first, so it is the enum's zero default value.
 */
using System.ComponentModel;
using QuataRo.FlowCollector.Configuration;


namespace IPCollector
{
    /// <summary>
    /// Attaches EnumTypeConverter as this enum's type converter.
    /// </summary>
    [TypeConverter(typeof(EnumTypeConverter))]
    public enum AggregatorType
    {
        None,
        TariscopeDatabase,

        FenbelixDatabase,

        CustomDatabase
    }
}
