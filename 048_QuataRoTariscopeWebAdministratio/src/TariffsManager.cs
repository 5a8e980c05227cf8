/*
 * Returns what DAL.Tarifs loads on a connection opened for this call and disposed when the method
 * returns.
 */
using QuataRo.Tariscope.WebAdministration.Settings;
using System.Collections.Generic;

namespace QuataRo.Tariscope.WebAdministration.Managers
{
    public class TariffsManager
    {
        public static IEnumerable<DAL.Tarif> GetTarriffs()
        {
            using(var cn = TariscopeSettings.Connection.GetConnection())
            {
                return DAL.Tarifs.Instance(cn).Load();
            }
        }
    }
}
