/*
 * Loads every call provider through the DAL on a connection opened for this call, which the using
 * block disposes when the method returns.
 */
using System.Collections.Generic;
using QuataRo.Tariscope.DAL;

namespace QuataRo.Tariscope.WebAdministration.Managers
{
    public class CallProviderManager
    {
        public static IEnumerable<CallProvider> GetAll()
        {
            using (var conn = Settings.TariscopeSettings.Connection.GetConnection())
            {
                var providers = CallProviders.Instance(conn).Load();
                return providers;
            }
        }
    }
}
