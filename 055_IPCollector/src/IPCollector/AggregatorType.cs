using System.ComponentModel;
using QuataRo.Shared.Components.Enums;


namespace IPCollector
{
    /// <summary>
    /// None is 0, the default of an unset field; add new members at the end to keep existing
    /// numbers.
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
