/*
 * Returns what DAL.Planes loads on a connection opened for this call and disposed when the method
 * returns.
 */
using QuataRo.Tariscope.WebAdministration.Settings;
using System.Collections.Generic;

namespace QuataRo.Tariscope.WebAdministration.Managers
{
    public class TariffPlansManager
    {
        public static IEnumerable<DAL.Plane> GetTariffPlans()
        {
            using (var cn = TariscopeSettings.Connection.GetConnection())
            {
                return DAL.Planes.Instance(cn).Load();
            }
        }
    }
}
