/*
 * Declares the aggregation-mode choices None, Address and Network, converted through
 * EnumTypeConverter.
 */
using QuataRo.FlowCollector.Configuration;
using System.ComponentModel;

namespace IPCollector
{
    [TypeConverter(typeof(EnumTypeConverter))]
    public enum AggregateModeEnum { None, Address, Network }
}
