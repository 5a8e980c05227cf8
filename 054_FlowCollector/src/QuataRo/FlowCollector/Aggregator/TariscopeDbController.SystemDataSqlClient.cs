/*
 * Reads PBX routing data from SQL Server through stored procedures and hands out the insert
 * command, all on a connection the caller opened and owns. Each loader groups rows by PBX id and
 * returns null on any exception, which makes the aggregator's Start fail.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.ServiceProcess;
using System.Data.SqlClient;
using System.Data;
using System.Xml;
using FlowCollector.Aggregator;

namespace QuataRo.FlowCollector.Aggregator
{
	class TariscopeDbController
	{
		SqlConnection cn = null;

		public TariscopeDbController(SqlConnection cn)
		{
			this.cn = cn;
		}

		/// <summary>
		/// Rows hold PBX id, range start, range end, zone and category; the bounds are read as
		/// 64-bit values and narrowed to uint. IpNetworkRange keeps reference equality, so the set
		/// keeps every row, even repeated ones.
		/// </summary>
		internal Dictionary<int, HashSet<IpNetworkRange>> LoadExternalNetworks()
		{
			try
			{
				Dictionary<int, HashSet<IpNetworkRange>> result = new Dictionary<int, HashSet<IpNetworkRange>>();
				SqlCommand cmd = MSSQL.NewCommand(cn, "ab_collector_load_outnetworks", true);
				Logger.Debug("External networks:");
				using (SqlDataReader reader = cmd.ExecuteReader())
				{
					while (reader.Read())
					{
						Logger.Debug(string.Format("PBXID={0}, From {1} To {2}, Zone: {3}, Category {4}", reader.GetInt32(0), reader.GetInt64(1), reader.GetInt64(2), reader.GetInt32(3), reader.GetInt32(4)));
						Int32 PBXId = reader.GetInt32(0);
						IpNetworkRange iprange = new IpNetworkRange(PBXId, (uint)reader.GetInt64(1), (uint)reader.GetInt64(2), reader.GetInt32(3), reader.GetInt32(4));
						HashSet<IpNetworkRange> networklist = null;
						if (result.TryGetValue(PBXId, out networklist) == true)
						{
							networklist.Add(iprange);
						}
						else
						{
							result.Add(PBXId, new HashSet<IpNetworkRange>() { iprange });
						}
					}
				}
				return result;
			}
			catch (Exception e)
			{
				Logger.Exception(e);
				return null;
			}
		}

		/// <summary>
		/// Groups rows like the external loader but reads only the id and the bounds, so zone and
		/// category stay 0; the List keeps reader order, which is the order IsInternalIP scans.
		/// </summary>
		internal Dictionary<int, List<IpNetworkRange>> LoadInternalPlan()
		{
			try
			{
				Dictionary<int, List<IpNetworkRange>> result = new Dictionary<int, List<IpNetworkRange>>();
				SqlCommand cmd = MSSQL.NewCommand(cn, "ab_collector_load_internalip", true);
				using (SqlDataReader reader = cmd.ExecuteReader())
				{

					Logger.Debug("Internal IP ranges:");
					while (reader.Read())
					{
						Int32 PBXId = reader.GetInt32(0);
						IpNetworkRange iprange = new IpNetworkRange(PBXId, (uint)reader.GetInt64(1), (uint)reader.GetInt64(2), 0, 0);
						Logger.Debug(iprange.ToString());
						List<IpNetworkRange> networklist = null;
						if (result.TryGetValue(PBXId, out networklist) == true)
						{
							networklist.Add(iprange);
						}
						else
						{
							result.Add(PBXId, new List<IpNetworkRange>() { iprange });
						}
					}
				}
				return result;
			}
			catch (Exception e)
			{
				Logger.Exception(e);
				return null;
			}
		}

		internal SqlCommand GetAddCommand()
		{
			return MSSQL.NewCommand(cn, "ab_addiprecord2", true);
		}

		/// <summary>
		/// Maps each sensor name to its PBX id; column 0 holds XML whose Sensor elements' text must
		/// match the exporter address on incoming records.
		/// </summary>
		internal Dictionary<string, int> LoadEquipmentList()
		{
			try
			{
				SqlCommand cmd = MSSQL.NewCommand(cn, "ab_collector_load_routers", true);
				Dictionary<string, int> allowedRouters = new Dictionary<string, int>();
				Logger.Debug("Allowed routers:");
				using (SqlDataReader reader = cmd.ExecuteReader())
				{
					while (reader.Read())
					{
						int pbxid = reader.GetInt32(1);
						string sensorstring = reader.GetString(0);
						// A row whose XML fails to parse, or that repeats a sensor already added,
						// throws inside this try; the empty catch drops the rest of that row and
						// goes on.
						try
						{
							if (string.IsNullOrEmpty(sensorstring) != true)
							{
								XmlDocument xdoc = new XmlDocument();
								xdoc.LoadXml(reader.GetString(0));
								XmlNodeList list = xdoc.GetElementsByTagName("Sensor");
								foreach (XmlNode n in list)
								{
									allowedRouters.Add(n.InnerText, pbxid);
									Logger.Debug(n.InnerText + ":" + pbxid.ToString());
								}
							}
						}
						catch
						{
						}
					}
				}

				// An empty map is logged but still returned, so Start continues and the worker
				// then skips every record.
				if (allowedRouters.Count == 0)
				{
					Logger.Error("There is no configured IP traffic equipment in Tariscope database. Please create one with type 'NetFlow sensor'.");
				}
				return allowedRouters;
			}
			catch (Exception e)
			{
				Logger.Exception(e);
				return null;
			}
		}

	}
}
