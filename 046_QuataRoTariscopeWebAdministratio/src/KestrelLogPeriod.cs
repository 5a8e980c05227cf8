/*
 * Lists the period choices held by TariscopeSettings.Server.KestrelLoggerPeriod for Kestrel
 * logging.
 */
using QuataRo.FlowCollector.Configuration;
using QuataRo.Tariscope.Common;

namespace QuataRo.Tariscope.WebAdministration.Settings
{
    public enum KestrelLogPeriod
    {
        Everyday,
        Everyweek,
        Everymonth
    }
}
