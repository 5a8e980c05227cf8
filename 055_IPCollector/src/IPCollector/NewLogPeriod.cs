/*
 * Enumerates the NewLogPeriod choices None, EveryHour, EveryDay and EveryMonth, with None as the
 * zero default value.
 */
using QuataRo.FlowCollector.Configuration;
using System.ComponentModel;

namespace IPCollector
{
    /// <summary>
    /// Attaches EnumTypeConverter as the converter, and every member pairs with its own
    /// LocalizedDescription key.
    /// </summary>
    [TypeConverter(typeof(EnumTypeConverter))]
    public enum NewLogPeriod
    {
        [LocalizedDescription("NewLogPeriodEnum_None")]
        None,

        [LocalizedDescription("NewLogPeriodEnum_EveryHour")]
        EveryHour,

        [LocalizedDescription("NewLogPeriodEnum_EveryDay")]
        EveryDay,

        [LocalizedDescription("NewLogPeriodEnum_EveryMonth")]
        EveryMonth
    }
}
