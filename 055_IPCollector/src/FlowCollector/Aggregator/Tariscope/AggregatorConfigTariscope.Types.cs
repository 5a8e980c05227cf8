/*
 * Declares the aggregation time-step choices, each tied to a localization key through
 * LocalizedDescription and converted by EnumTypeConverter.
 */
using QuataRo.FlowCollector.Configuration;
using IPCollector;
using System.ComponentModel;

namespace FlowCollector.Aggregator.Tariscope
{
    /// <summary>
    /// Underlying values follow declaration order, so None is 0 and Day is 5; inserting a member
    /// shifts the values of later ones.
    /// </summary>
    [TypeConverter(typeof(EnumTypeConverter))]
    public enum AggregateTimeModeEnum
    {
        [LocalizedDescription("AggregateTimeMode_None")]
        None,
        [LocalizedDescription("AggregateTimeMode_Second")]
        Second,
        [LocalizedDescription("AggregateTimeMode_Minute")]
        Minute,
        [LocalizedDescription("AggregateTimeMode_TenMinute")]
        TenMinute,
        [LocalizedDescription("AggregateTimeMode_Hour")]
        Hour,
        [LocalizedDescription("AggregateTimeMode_Day")]
        Day
    }
}
