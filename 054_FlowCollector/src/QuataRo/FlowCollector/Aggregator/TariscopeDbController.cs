/*
 * Reads collector lookup data from the Tariscope database through stored procedures on a
 * connection the caller supplies. It loads routers keyed by exporter address, external network
 * ranges and internal ranges, each grouped by PBX id. Every loader returns null on any error and
 * discards partial results, which the aggregator's Start treats as a failed start.
 */
using System;
using System.Collections.Generic;
using System.Text;
using Microsoft.Data.SqlClient;

namespace QuataRo.FlowCollector.Aggregator
{
    class TariscopeDbController
    {
        /// <summary>
        /// Not owned here: it must already be open when a loader runs, and the caller disposes it.
        /// </summary>
        readonly SqlConnection cn;

        public TariscopeDbController(SqlConnection cn)
        {
            this.cn = cn;
        }

        /// <summary>
        /// Reads PBX id, range start and end as 64-bit values cast to uint, zone and category.
        /// IpNetworkRange keeps reference equality, so each row adds a new set entry even when its
        /// values repeat another row.
        /// </summary>
        internal Dictionary<int, HashSet<IpNetworkRange>> LoadExternalNetworks()
        {
            try
            {
                Dictionary<int, HashSet<IpNetworkRange>> rslt = new Dictionary<int, HashSet<IpNetworkRange>>();
                SqlCommand cmd = MSSQL.NewCommand(cn, "ab_collector_load_outnetworks");
                Logger.Debug($"External networks:");
                using (var rd = cmd.ExecuteReader())
                {
                    while (rd.Read())
                    {
                        Logger.Debug($"PBXID={rd.GetInt32(0)}, From {rd.GetInt64(1)} To {rd.GetInt64(2)}, Zone: {rd.GetInt32(3)}, Category {rd.GetInt32(4)}");
                        int pbx = rd.GetInt32(0);
                        IpNetworkRange range = new IpNetworkRange(pbx, (uint)rd.GetInt64(1), (uint)rd.GetInt64(2), rd.GetInt32(3), rd.GetInt32(4));
                        HashSet<IpNetworkRange> val = null;
                        if (rslt.TryGetValue(pbx, out val))
                            val.Add(range);
                        else
                            rslt.Add(pbx, new HashSet<IpNetworkRange>() { range });
                    }
                }
                return rslt;
            }
            catch (Exception ex) { Logger.Exception(ex); return null; }
        }

        /// <summary>
        /// Same shape without zone and category, which are set to 0; the list keeps row order, and
        /// IsInternalIP scans it in that order.
        /// </summary>
        internal Dictionary<int, List<IpNetworkRange>> LoadInternalPlan()
        {
            try
            {
                Dictionary<int, List<IpNetworkRange>> rslt = new Dictionary<int, List<IpNetworkRange>>();
                SqlCommand cmd = MSSQL.NewCommand(cn, "ab_collector_load_internalip");
                using (var rd = cmd.ExecuteReader())
                {
                    Logger.Debug($"Internal IP ranges:");
                    while (rd.Read())
                    {
                        int pbx = rd.GetInt32(0);
                        IpNetworkRange range = new IpNetworkRange(pbx, (uint)rd.GetInt64(1), (uint)rd.GetInt64(2), 0, 0);
                        Logger.Debug(range.ToString());
                        List<IpNetworkRange> val = null;
                        if (rslt.TryGetValue(pbx, out val))
                            val.Add(range);
                        else
                            rslt.Add(pbx, new List<IpNetworkRange>() { range });
                    }
                    return rslt;
                }
            }
            catch (Exception ex) { Logger.Exception(ex); return null; }
        }

        /// <summary>
        /// Returns a command for ab_addiprecord2 with its parameters derived from the server.
        /// </summary>
        internal SqlCommand GetAddCommand()
        {
            return MSSQL.NewCommand(cn, "ab_addiprecord2");
        }

        /// <summary>
        /// Column 0 holds a router's XML configuration and column 1 its PBX id; every sensor
        /// address listed in the XML maps to that id. Empty XML skips the row.
        /// </summary>
        internal Dictionary<string, int> LoadEquipmentList()
        {
            try
            {
                SqlCommand cmd = MSSQL.NewCommand(cn, "ab_collector_load_routers");
                Dictionary<string, int> rslt = new Dictionary<string, int>();
                Logger.Info("Allowed routers:");
                using (var rd = cmd.ExecuteReader())
                {
                    while (rd.Read())
                    {
                        int netid = rd.GetInt32(1);
                        string configxml = rd.GetString(0);
                        try
                        {
                            if (string.IsNullOrEmpty(configxml))
                                continue;
                            var info = QuataRo.Shared.Extensions.Serializer.FromXml(new FlowCollector.Aggregator.Tariscope.NetFlowConfiguration(), configxml);
                            foreach (var eq in info.Sensors)
                            {
                                rslt.Add(eq, netid);
                                Logger.Info($"{eq}:{netid}");
                            }
                        }
                        catch
                        {

                            // A parse error, or a sensor address already mapped (which makes
                            // Dictionary.Add throw), abandons the rest of that row; sensors added
                            // before it stay.
                            continue;
                        }
                    }
                }
                // An empty map is still returned rather than null, so Start succeeds and the
                // worker then skips every record.
                if (rslt.Count == 0)
                    Logger.Error("There is no configured IP traffic equipment in Tariscope database. Please create one with type 'NetFlow sensor'.");
                return rslt;
            }
            catch (Exception ex) { Logger.Exception(ex);  return null; };
        }
    }
}
