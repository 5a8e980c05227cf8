/*
 * Service kinds numbered from 1: Forecasting 1, Watchdog 2, Guardian 3, Engine 4.
 */
namespace QuataRo.Tariscope.WebAdministration.AI.Enums
{
    enum AIServiceType
    {
        Forecasting = 1,
        Watchdog,
        Guardian,
        Engine
    }
}
