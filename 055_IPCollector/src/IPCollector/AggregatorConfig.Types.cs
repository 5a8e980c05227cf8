/*
 * Declares option enums for log period, compression and aggregator type, each using
 * EnumTypeConverter as its TypeConverter.
 */
using QuataRo.FlowCollector.Configuration;
using System.ComponentModel;
using System.Xml.Serialization;

namespace IPCollector
{
    [TypeConverter(typeof(EnumTypeConverter))]
    public enum NewLogPeriodEnum
    {
        [LocalizedDescription("NewLogPeriod_None")]
        None, 
        [LocalizedDescription("NewLogPeriod_EveryHour")]
        EveryHour, 
        [LocalizedDescription("NewLogPeriod_EveryDay")]
        EveryDay, 
        [LocalizedDescription("NewLogPeriod_EveryMonth")]
        EveryMonth
    }

    [TypeConverter(typeof(EnumTypeConverter))]
    public enum CompressionModeEnum
    {
        /// <summary>
        /// Only None carries a localization key; Zip, Bzip and Zlib have no LocalizedDescription
        /// attribute.
        /// </summary>
        [LocalizedDescription("CompressionMode_None")]
        None, 
        Zip, 
        Bzip, 
        Zlib
    }

    [TypeConverter(typeof(EnumTypeConverter))]
    public enum AggregatorTypeEnum
    {
        /// <summary>
        /// No member here carries a LocalizedDescription key; None is 0 and CustomDatabase is 3.
        /// </summary>
        None,
        TariscopeDatabase,
        FenbelixDatabase,
        CustomDatabase
    }
}
