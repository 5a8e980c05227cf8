/*
 * Maps each zone ID to a tariff ID and to a provider ID, both read from one stored-procedure row
 * per zone. A duplicate zone ID makes Add throw, so the load returns 1 and keeps the zones read so
 * far.
 */
using System.Collections.Generic;
using System.Data.SqlClient;

namespace Tariscope
{
    /// <summary>
    /// Класс - зависимость зон от тарифов
    /// </summary>
    public class ZonesTarifs
    {

        #region [ Private Fields ] -------------------------
        
        private SortedList<int, int> slZonesTarifs = new SortedList<int, int>();
        private SortedList<int, int> slZonesProviders = new SortedList<int, int>(); 
        #endregion
        #region [ public methods ] ---------------------------------------------
        public int LoadToZonesTarifs(SqlConnection cn)
        {
            try
            {
                slZonesTarifs.Clear();
                slZonesProviders.Clear();
                using (SqlDataReader drZones = MSSQL.NewCommand(cn, "ab_collector_load_zonestarifs", true).ExecuteReader())
                {
                    while (drZones.Read())
                    {
                        slZonesTarifs.Add(drZones.GetInt32(0), drZones.GetInt32(1));
                        slZonesProviders.Add(drZones.GetInt32(0), drZones.GetInt32(2));
                    }
                }
                
            }
            catch
            {
                return 1;
            }
            return 0;
        }
        /// <summary>
        /// An unknown zone returns 0, because TryGetValue resets its out argument to the default
        /// when the key is missing.
        /// </summary>
        public int GetTarifID(int ZoneID)
        {
            int result = - 1;

            slZonesTarifs.TryGetValue(ZoneID, out result);
            return result;

        }
        /// <summary>
        /// An unknown zone returns 0 here as well.
        /// </summary>
        public int GetProviderID(int ZoneID)
        {
            int result = 0;
            slZonesProviders.TryGetValue(ZoneID, out result);
            return result;
        } 
        #endregion
    }
}
