/*
 * Turns flow records from a shared storage into aggregated rows in SQL Server. A worker thread
 * polls the storage every 100 ms, classifies each record's endpoints against its router's internal
 * and external ranges, builds an AggregatorKey and merges byte counts into a buffer guarded by
 * BufferLock. A timer, an oversize buffer or Stop swaps that buffer out and hands it to a new
 * writer thread that inserts one row per direction. Configuration must be set before Start, which
 * reads the connection string from it.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using System.Text;
using System.ServiceProcess;
using System.Threading;
using System.Data.SqlClient;
using System.Data;
using QuataRo.FlowCollector.Aggregator;
using FlowCollector.Aggregator.AggregatorTariscope;
using FlowCollector.Aggregator.Tariscope;
using QuataRo.FlowCollector;
using FlowCollector.Aggregator.Standalone;
using QuataRo.FlowCollector.Protocols;
using IPCollector;

namespace FlowCollector.Aggregator
{
	public class TariscopeAggregator : IFlowAggregator
	{
		private bool m_IsRunning = false;
		private Thread thrAgregator;
		private ManualResetEvent StopAggregateEvent;
		private FlowsStorage FlowStorageInstance = null;

		/// <summary>
		/// Exporter address to PBX id, loaded in Start; the worker and the writer threads both look
		/// records up here.
		/// </summary>
		private Dictionary<string, int> RouterEquipment = null;
		/// <summary>
		/// Per PBX id, the external and internal ranges used to classify each flow's endpoints.
		/// </summary>
		private Dictionary<int, HashSet<IpNetworkRange>> ExternalNetworks = null;
		private Dictionary<int, List<IpNetworkRange>> InternalNetworks = null;
		/// <summary>
		/// Swapped for a new dictionary on each flush; the worker and the flush both lock on
		/// BufferLock.
		/// </summary>
		private Dictionary<AggregatorKey, FlowRecord> BufferedFlows = new Dictionary<AggregatorKey, FlowRecord>();
		private readonly object BufferLock = new object();
		/// <summary>
		/// Exporters a writer has already warned about, so each is logged once until the list
		/// passes 100 entries and is cleared.
		/// </summary>
		private List<string> UnknownRoutersList = new List<string>();
		private Timer tmrWriteDatabase = null;
		private FlowCollectorConfig pConfig = null;
		/// <summary>
		/// Parsed in the Configuration setter; holds the port, protocol, time and network options
		/// the worker reads.
		/// </summary>
		private TariscopeAggregatorConfiguration SpecialOptions = null;

		public TariscopeAggregator(FlowsStorage StorageInstance, ManualResetEvent mevent)
			: base(StorageInstance, mevent)
		{
			thrAgregator = new Thread(new ThreadStart(AggegatorWorker));
			thrAgregator.Name = "Aggregator";
			StopAggregateEvent = mevent;
			FlowStorageInstance = StorageInstance;
		}

		/// <summary>
		/// Loops until m_IsRunning goes false; each pass takes whatever the storage holds and
		/// merges it into BufferedFlows.
		/// </summary>
		private void AggegatorWorker()
		{
			try
			{
				while (m_IsRunning == true)
				{
					Thread.Sleep(100);

					List<FlowRecord> listRecords = FlowStorageInstance.GetRecords();
					if (listRecords != null && listRecords.Count > 0)
					{
						Logger.Debug(() => string.Format("Records: {0}", listRecords.Count));

						// The whole batch is merged under BufferLock, so a flush cannot swap the
						// buffer out in the middle of it.
						lock (BufferLock)
						{
							foreach (FlowRecord rec in listRecords)
							{
								int RouterID = 0;
								// Records from exporters with no PBX id are skipped here without a
								// log entry.
								if (RouterEquipment.TryGetValue(rec.ExporterAddress, out RouterID) == true)
								{
									Logger.Debug(() => string.Format("Aggregating record: {0}", rec.ToString()));

									uint IpSrc = rec.ipv4SrcAddr;
									uint IpDst = rec.ipv4DstAddr;
									uint NextHop = rec.NextHopIP;
									ushort SrcPort = 0;
									ushort DstPort = 0;
									byte ProtocolID = 0;


									// Zeroing ports or protocol makes flows that differ only in
									// those fields share a key and merge.
									if (SpecialOptions.AggregatePort == true)
									{
										SrcPort = 0;
										DstPort = 0;
									}
									else
									{
										SrcPort = rec.SrcPort;
										DstPort = rec.DstPort;
									}

									if (SpecialOptions.AggregateProtocol == true)
										ProtocolID = 0;
									else
										ProtocolID = rec.ProtocolID;

									TariscopeNetworkInfo SrcNetworkInfo = GetFlowLocation(IpSrc, RouterID);
									TariscopeNetworkInfo DstNetworkInfo = GetFlowLocation(IpDst, RouterID);
									

									// Only external endpoints are rewritten, and only in Network
									// mode: each becomes the start of its external range, e.g.
									// 1100 in 1000–1255 becomes 1000, so all traffic to that
									// network merges. An external address that matched no range
									// becomes 0. Internal endpoints keep their own address.
									if (SrcNetworkInfo.IsInternal == false || DstNetworkInfo.IsInternal == false)
									{ // Calc external part here
										if (SrcNetworkInfo.IsInternal == true && DstNetworkInfo.IsInternal == false)
										{
											// outcoming traffic
											if (SpecialOptions.AggregateMode == AggregateModeEnum.Network)
												IpDst = DstNetworkInfo.NetworkIP;
										}
										else if (SrcNetworkInfo.IsInternal == false && DstNetworkInfo.IsInternal == true)
										{
											// incoming traffic
											if (SpecialOptions.AggregateMode == AggregateModeEnum.Network)
												IpSrc = SrcNetworkInfo.NetworkIP;
										}
										else if (SrcNetworkInfo.IsInternal == false && DstNetworkInfo.IsInternal == false)
										{
											if (SpecialOptions.AggregateMode == AggregateModeEnum.Network)
											{
												IpDst = DstNetworkInfo.NetworkIP;
												IpSrc = SrcNetworkInfo.NetworkIP;
											}
										}


									}

									// ItemTime is the bucket start from AggregateTime, so records
									// in the same bucket with equal other fields share this key.
									AggregatorKey Key = new AggregatorKey()
									{
										srcIP = IpSrc,
										dstIP = IpDst,
										srcPort = SrcPort,
										dstPort = DstPort,
										Protocol = ProtocolID,
										NextHopIP = NextHop,
										ItemTime = AggregateTime(rec.RecordDate)
									};



									FlowRecord SavedRecord;
									// The entry keeps the first record object stored for its key;
									// each later record passes its OUT_BYTES and IN_BYTES fields
									// to AggregateProcessor with Sum, to be added into that
									// object.
									if (BufferedFlows.TryGetValue(Key, out SavedRecord) == true)
									{
										AggregateProcessor.TryAggregateField(SavedRecord.Fields, rec.Fields, TemplateType.OUT_BYTES, Standalone.AggregationType.Sum);
										AggregateProcessor.TryAggregateField(SavedRecord.Fields, rec.Fields, TemplateType.IN_BYTES, Standalone.AggregationType.Sum);
									}
									else
									{
										BufferedFlows.Add(Key, rec);
										// A new key past MaxRecordsInBuffer forces a flush at
										// once; the worker already holds BufferLock, and Monitor
										// locks are reentrant, so the nested lock in
										// FlushToDatabase succeeds on this thread.
										if (BufferedFlows.Count > this.Configuration.MaxRecordsInBuffer)
										{
											Logger.Warning(string.Format("Flush because too much records: {0}", BufferedFlows.Count));
											FlushToDatabase();
										}
									}
								}
							}
						}
					}
				}
			}
			catch (ThreadAbortException)
			{
				Logger.Status("Aggregator terminate");
			}
			catch (Exception e)
			{
				Logger.Exception("Aggregator thread", e);
			}
		}


		/// <summary>
		/// Order matters: the timer is disposed first so it cannot start another flush, then the
		/// worker is joined before the remaining buffer is flushed.
		/// </summary>
		public override bool Stop()
		{
			m_IsRunning = false;
			if (tmrWriteDatabase != null)
			{
				tmrWriteDatabase.Dispose();
				tmrWriteDatabase = null;
			}

			if (thrAgregator != null)
			{
				StopAggregateEvent.Set();
				if (thrAgregator.IsAlive)
					thrAgregator.Join();
			}

			FlushToDatabase();

			return true;
		}
		public override bool Start()
		{
			if (m_IsRunning == false)
			{
				// The application name is written back into Configuration.ConnectionString, so
				// every later connection, from the loader and from each writer, carries it.
				SqlConnectionStringBuilder builder = new SqlConnectionStringBuilder(this.Configuration.ConnectionString);
				builder.ApplicationName = "Traffic collector";
				this.Configuration.ConnectionString = builder.ConnectionString;

				// Only logs the outcome; a failed test does not stop the start.
				TestDatabaseConnection();

				LoadTariscopeInformation();
				// Each loader returns null on error, so a failed load ends the start here, before
				// the timer or the thread exist.
				if (RouterEquipment == null || ExternalNetworks == null || InternalNetworks == null)
				{
					Logger.Error("Aggregator equipment information is not loaded");
					return false;
				}

				// Calls FlushToDatabase(object) on a pool thread, first after one
				// DatabaseFlushInterval and then once every interval.
				tmrWriteDatabase = new Timer(FlushToDatabase, null, this.Configuration.DatabaseFlushInterval, this.Configuration.DatabaseFlushInterval);

				// Set before the thread starts, since the worker's loop exits at once while this
				// is false.
				m_IsRunning = true;
				thrAgregator.Start();

				return true;
			}
			else
			{
				Logger.Error("Aggregator is already running");
				return false;
			}
		}

		public override bool IsRunning()
		{
			return m_IsRunning;
		}

		public override FlowCollectorConfig Configuration
		{
			get { return pConfig; }
			set
			{
				// pConfig is assigned first because the parse below reads the options through this
				// getter.
				pConfig = value;
				try
				{
					SpecialOptions = SerializeExtensions.Serializer.FromXML<TariscopeAggregatorConfiguration>(SpecialOptions, Configuration.AggregatorSpecialOptions);
				}
				catch
				{
					SpecialOptions = new TariscopeAggregatorConfiguration()
					{
						AggregateMode = AggregateModeEnum.Address,
						AggregatePort = true,
						AggregateTime = AggregateTimeModeEnum.OnePerHour,
                        OnlineCharging = false,
						AggregateProtocol = false
					};
				}
			}

		}

		private void LoadTariscopeInformation()
		{
			try
			{
				Logger.Debug("Loading equipment and network information from Tariscope database");
				using (SqlConnection cn = new SqlConnection(this.Configuration.ConnectionString))
				{
					cn.Open();
					TariscopeDbController ctrl = new TariscopeDbController(cn);
					RouterEquipment = ctrl.LoadEquipmentList();
					ExternalNetworks = ctrl.LoadExternalNetworks();
					InternalNetworks = ctrl.LoadInternalPlan();
				}
				Logger.Debug("Aggregator equipment information loaded.");
			}
			catch (Exception e)
			{
				Logger.Exception("LoadTariscopeInformation", e);
			}
		}

		

		/// <summary>
		/// Takes the current buffer under BufferLock, leaves an empty one in its place and writes
		/// the old one on a new thread, so aggregation goes on while SQL Server is slow. The timer,
		/// the worker on overflow and Stop all call it, so several writer threads may run at once.
		/// </summary>
		private void FlushToDatabase()
		{
			try
			{
				if (BufferedFlows.Values.Count > 0)
				{
					Logger.Debug("Flushing to database ");
					Dictionary<AggregatorKey, FlowRecord> oldbuffer = null;
					lock (BufferLock)
					{
						oldbuffer = BufferedFlows;
						BufferedFlows = new Dictionary<AggregatorKey, FlowRecord>();
					}

                    
					if (oldbuffer.Count > 0)
					{
						Thread thr = new Thread(ThreadDBWriterFunction);
						thr.Name = "DBWriter " + oldbuffer.Count;
						thr.Start(oldbuffer);
					}
				}
			}
			catch (Exception e)
			{
				Logger.Exception(e);
			}
		}

		private void FlushToDatabase(object param)
		{
			FlushToDatabase();
		}

		/// <summary>
		/// Writes one buffer on its own connection, reusing a single command and resetting its
		/// parameters for each record.
		/// </summary>
		private void ThreadDBWriterFunction(object param)
		{
			Dictionary<AggregatorKey, FlowRecord> oldbuffer = (Dictionary<AggregatorKey, FlowRecord>)param;

			using (SqlConnection cn = new SqlConnection(this.Configuration.ConnectionString))
			{
				try
				{
					cn.Open();
					using (SqlCommand WriteToDb = new TariscopeDbController(cn).GetAddCommand())
					{
						if (this.Logger.Loglevel >= LogLevels.Debug) Logger.Info(string.Format("Sending to SQL Server {0} records", oldbuffer.Count));
						
						foreach (KeyValuePair<AggregatorKey, FlowRecord> EachRecord in oldbuffer)
						{
							FlowRecord rec = EachRecord.Value;

							int RouterID = 0;
							if (RouterEquipment.TryGetValue(rec.ExporterAddress, out RouterID) == true)
							{
								try
								{
									SqlParameterCollection pp = WriteToDb.Parameters;
                                    
                                    pp["@pbxid"].Value = RouterID;
									pp["@aggregate"].Value = SpecialOptions.AggregateTime > AggregateTimeModeEnum.NoAggregate;
									pp["@startdatetime"].Value = EachRecord.Key.ItemTime;
									// Key addresses are uint; their bytes, which BitConverter
									// gives in machine order, go through
									// NetworkConverter.BytesToInt32 to get the int sent to SQL
									// Server.
									int IpSrc = NetworkConverter.BytesToInt32(BitConverter.GetBytes(EachRecord.Key.srcIP));
									int IpDst = NetworkConverter.BytesToInt32(BitConverter.GetBytes(EachRecord.Key.dstIP));
									int NextHopIP = NetworkConverter.BytesToInt32(BitConverter.GetBytes(EachRecord.Key.NextHopIP));
                                    
									pp["@nexthop"].Value = NextHopIP;
									pp["@srcip"].Value = IpSrc;
									pp["@srcport"].Value = EachRecord.Key.srcPort;
									pp["@dstip"].Value = IpDst;
									pp["@dstport"].Value = EachRecord.Key.dstPort;
									pp["@octets"].Value = rec.outBytes;
									pp["@protocol"].Value = EachRecord.Key.Protocol;
									


									// Each direction that has bytes gets its own row: outBytes
									// from src to dst, then inBytes with addresses and ports
									// swapped. A record with neither count above 0 writes nothing.
									if (rec.outBytes > 0) WriteToDb.ExecuteNonQuery();
									if (rec.inBytes > 0)
									{
										pp["@srcip"].Value = IpDst;
										pp["@srcport"].Value = EachRecord.Key.dstPort;
										pp["@dstip"].Value = IpSrc;
										pp["@dstport"].Value = EachRecord.Key.srcPort;
										pp["@octets"].Value = rec.inBytes;
										WriteToDb.ExecuteNonQuery();
									}
								}
								catch (Exception e)
								{
									Logger.Exception(e);
								}
							}
							else
							{
								// Warn once per unknown exporter; clearing the list after 100
								// entries bounds its size and lets earlier exporters be reported
								// again.
								if (UnknownRoutersList.Contains(rec.ExporterAddress) == false)
								{
									UnknownRoutersList.Add(rec.ExporterAddress);
									Logger.Warning(string.Format("Warning! received data from unknown equipment {0}. Data was dropped.", rec.ExporterAddress));
									if (UnknownRoutersList.Count > 100)
									{
										UnknownRoutersList.Clear();
									}
								}
							}
						}
					}
					if (this.Logger.Loglevel >= LogLevels.Debug) Logger.Info(string.Format("Complete sending to SQL Server {0} records", oldbuffer.Count));
				}
				catch (Exception DbException)
				{
					Logger.Exception(DbException);
					return;
				}
			}
		}
		/// <summary>
		/// Opens one connection only to log the server, its version and the database; failures are
		/// logged, not thrown.
		/// </summary>
		private void TestDatabaseConnection()
		{
			try
			{
				using (SqlConnection cn = new SqlConnection(this.Configuration.ConnectionString))
				{
					cn.Open();
					Logger.Status("SQL Server Connection established to: {0}", string.Format("{0} ({1})\\{2}", cn.DataSource, cn.ServerVersion, cn.Database));

				}
            }
			catch (Exception e)
			{
				Logger.CriticalError("SQL Server connection failed: {0}. Aggregator will try to reconnect automatically.", e.Message);
			}
		}

		/// <summary>
		/// Scans the PBX's internal ranges in order; a PBX with no entry counts every address as
		/// external.
		/// </summary>
		private bool IsInternalIP(uint IpV4Address, int pbxid)
		{
			if (this.Configuration.LogLevel == LogLevels.Trace)
			{
				Logger.Debug("Got IP: {0} - {1}", IpV4Address.ToString(), AddressHelpers.IPv4ToString(IpV4Address));
				Logger.Debug("PBXID: {0}", pbxid);
			}

			List<IpNetworkRange> iplist = null;
			if (InternalNetworks.TryGetValue(pbxid, out iplist) == true)
			{
				foreach (IpNetworkRange ipr in iplist)
				{
					if (ipr.IsIpInRange(IpV4Address) == true)
						return true;
				}
			}
			return false;
		}

		/// <summary>
		/// Returns the first external range of the PBX that contains ip; where ranges overlap, the
		/// choice follows HashSet enumeration order. No match gives all zeros with IsInternal
		/// false.
		/// </summary>
		private TariscopeNetworkInfo GetNetworkByAddr(uint ip, int PBXID)
		{
			HashSet<IpNetworkRange> networklist = null;
			if (ExternalNetworks.TryGetValue(PBXID, out networklist) == true)
			{
				foreach (IpNetworkRange net in networklist)
				{
					if (net.IsIpInRange(ip) == true)
						return net.GetNetworkInfo();
				}
			}
			return new TariscopeNetworkInfo(0, 0, 0, false);
		}

		/// <summary>
		/// An internal address keeps itself as NetworkIP, with zone and category 0; any other
		/// address goes to the external lookup.
		/// </summary>
		private TariscopeNetworkInfo GetFlowLocation(uint addrref, int PBXID)
		{
			if (IsInternalIP(addrref, PBXID) == true)
				return new TariscopeNetworkInfo(addrref, 0, 0, true);
			else
			{
				return GetNetworkByAddr(addrref, PBXID);
			}
		}

		/// <summary>
		/// Rounds the record time down to its bucket; e.g. 12:37:45 gives 12:30:00 for Every10Min
		/// and 12:00:00 for OnePerHour. Sub-second parts are kept only for NoAggregate.
		/// </summary>
		private DateTime AggregateTime(DateTime RecordTime)
		{
			switch (SpecialOptions.AggregateTime)
			{
				case AggregateTimeModeEnum.NoAggregate:
					return RecordTime;

				case AggregateTimeModeEnum.EveryMinute:
					return RecordTime.AddTicks(-(RecordTime.Ticks % TimeSpan.TicksPerMinute));

				case AggregateTimeModeEnum.Every10Min:
					// -RecordTime.Minute % 10 parses as (-Minute) % 10, and C# keeps the
					// dividend's sign, so minute 37 gives -7 and the time moves back 7 minutes.
					DateTime sec = RecordTime.AddTicks(-(RecordTime.Ticks % TimeSpan.TicksPerMinute));
					return sec.AddMinutes(-RecordTime.Minute % 10);

				case AggregateTimeModeEnum.OnePerHour:
					return RecordTime.AddTicks(-(RecordTime.Ticks % TimeSpan.TicksPerHour));

				case AggregateTimeModeEnum.OnePerDay:
					return RecordTime.Date;

				default:
					return RecordTime;
			}
		}
	}
}
