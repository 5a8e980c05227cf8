/*
 * Turns raw flow records into per-PBX traffic totals and writes them to the Tariscope database. A
 * worker thread polls FlowsStorage and drops records from unknown exporters. For each remaining
 * record it builds an AggregatorKey, zeroing ports or protocol, replacing external addresses with
 * their network address and truncating the time as SpecialOptions dictate, then sums byte counters
 * into BufferedFlows. A timer periodically swaps that buffer out and hands it to a fresh writer
 * thread, which bulk-copies rows into a session temp table and MERGEs them into IPV4Traffic,
 * putting the batch back into the buffer on failure. Configuration must be set before Start, which
 * loads the router and network lookup tables before the timer and worker begin.
 */
using System;
using System.Text;
using System.Threading;
using QuataRo.FlowCollector.Configuration;
using QuataRo.Shared.Logger;
using QuataRo.Shared.Extensions;
using System.Collections.Generic;
using Microsoft.Data.SqlClient;
using QuataRo.Tariscope.Common;
using QuataRo.Shared.Binary;
using System.Data;
using QuataRo.FlowCollector.Protocols.FlowsTemplates;
using QuataRo.FlowCollector.Aggregator.Standalone;
using QuataRo.FlowCollector.Aggregator.Tariscope;

namespace QuataRo.FlowCollector.Aggregator
{
    /// <summary>
    /// Result of locating an address. An internal address gets itself with zone and category 0, an
    /// external one gets the matching range's start with its zone and category, and an unmatched
    /// one gets all zeros.
    /// </summary>
    public struct TariscopeNetworkInfo
    {
        public uint NetworkIP;
        public int ZoneID;
        public int CategoryID;
        public bool IsInternal;

        public TariscopeNetworkInfo(uint ip, int ZoneID, int CategoryID, bool IsInternal)
        {
            this.NetworkIP = ip;
            this.ZoneID = ZoneID;
            this.CategoryID = CategoryID;
            this.IsInternal = IsInternal;
        }

        public override string ToString()
        {
            return $"network: {AddressHelpers.IPv4ToString(NetworkIP)}";
        }
    }
    public class TariscopeAggregator : IFlowAggregator
    {
        // constants for create temporaty table;
        const string DDL_TempTrafficTableName = "#ipv4temp";
        /// <summary>
        /// The # prefix makes this a SQL Server temp table visible only to the session that created
        /// it, so creation, bulk copy and MERGE must share one open connection. Its primary key
        /// equals the MERGE join columns, and duplicate keys would make the bulk copy fail, which
        /// is why AddOrSumRow collapses rows first.
        /// </summary>
        const string DDL_CreateTempTrafficTable = @"
    CREATE TABLE [dbo].[#ipv4temp](
    [PBXID] [int] NOT NULL,
    [StartDateTime] [datetime] NOT NULL,
    [SrcIP] [int] NOT NULL,
    [SrcPort] [int] NOT NULL,
    [DstIP] [int] NOT NULL,
    [DstPort] [int] NOT NULL,
    [Octets] [bigint] NOT NULL,
    [Protocol] [tinyint] NOT NULL,
    [NextHopIP] [int] NOT NULL,
    [ID] [int] IDENTITY(1,1) NOT NULL,
    PRIMARY KEY(PBXID,StartDateTime,SrcIP,DstIP,SrcPort,DstPort,Protocol,NextHopIP)
 )";

        /// <summary>
        /// Adds Octets onto an existing IPV4Traffic row with the same key. Otherwise it inserts a
        /// new row with host masks of 32, duration 1, category 1 and abonent ids resolved per
        /// address by dbo.GetAbonentForIP.
        /// </summary>
        const string SQL_MERGETRAFFIC_QUERY =
             @"MERGE INTO dbo.IPV4Traffic AS D USING #ipv4temp AS S 
        ON (S.PBXID=D.PBXID AND
            S.[StartDateTime]=D.[StartDateTime] AND
            S.[SrcIP]=D.[SrcIP] AND
            S.[DstIP]=D.[DstIP] AND
            S.[SrcPort]=D.[SrcPort] AND
            S.[DstPort]=D.[DstPort] AND
            S.[Protocol]=D.[Protocol] AND
            S.[NextHopIP]=D.[NextHopIP]
        )
    WHEN MATCHED THEN
        UPDATE SET D.Octets+=S.Octets
    WHEN NOT MATCHED THEN
        INSERT (ID, 
                PBXID, 
                SrcIP, SrcPort, SrcMask, 
                DstIP, DstPort, DstMask, 
                StartDateTime, SessionDuration,
                FromAbonentID,ToAbonentID,CategoryID,
                Octets,Protocol,NextHopIP) 
        VALUES (NEWID(),
                S.PBXID,
                S.SrcIP,S.SrcPort,32,
                S.DstIP,S.DstPort,32,
                S.StartDateTime, 1,
                dbo.GetAbonentForIP(S.PBXID,S.SrcIP,S.StartDateTime),dbo.GetAbonentForIP(S.PBXID,S.DstIP,S.StartDateTime),1,
                S.Octets,S.Protocol,S.NextHopIP);";

        /// <summary>
        /// Read by the worker loop on every pass; Stop clears it so the loop exits after its
        /// current batch.
        /// </summary>
        bool m_IsRunning;
        readonly Thread thrAgregator;

        readonly FlowsStorage FlowStorageInstance;
        /// <summary>
        /// Replaced wholesale on each flush and guarded by BufferLock.
        /// </summary>
        Dictionary<AggregatorKey, FlowRecord> BufferedFlows = new Dictionary<AggregatorKey, FlowRecord>();
        readonly object BufferLock = new object();
        private List<string> UnknownRoutersList = new List<string>();

        /// <summary>
        /// Maps an exporter address string to its PBX id; records from addresses missing here are
        /// skipped.
        /// </summary>
        private Dictionary<string, int> RouterEquipment;
        /// <summary>
        /// External ranges per PBX id, used to collapse external addresses to a network address.
        /// </summary>
        private Dictionary<int, HashSet<IpNetworkRange>> ExternalNetworks;
        /// <summary>
        /// Internal ranges per PBX id; an address inside any of them counts as internal.
        /// </summary>
        private Dictionary<int, List<IpNetworkRange>> InternalNetworks;

        private System.Threading.Timer tmrWriteDatabase;

        private string DatabaseConnectionString;

        /// <summary>
        /// Only creates the worker thread; Start begins it after the lookup tables and timer exist.
        /// </summary>
        public TariscopeAggregator(FlowsStorage StorageInstance, System.Threading.ManualResetEvent mevent) : base(StorageInstance, mevent)
        {
            thrAgregator = new Thread(this.ThreadAggegatorWorker) { Name = "Flow aggregator" };
            this.FlowStorageInstance = StorageInstance;
        }

        private IPCollector.FlowCollectorConfig pConfig;

        /// <summary>
        /// The setter stores the config first because the XML parse reads it back through this
        /// getter. Any failure, including a null value or unparsable AggregatorSpecialOptions,
        /// falls back to defaults: port aggregation on, protocol kept, hourly time slots, Both
        /// mode.
        /// </summary>
        public override IPCollector.FlowCollectorConfig Configuration
        {
            get
            {
                return pConfig;
            }
            set
            {
                pConfig = value;
                try
                {
                    SpecialOptions = QuataRo.Shared.Extensions.Serializer.FromXml(SpecialOptions, Configuration.AggregatorSpecialOptions);
                }
                catch (Exception)
                {
                    SpecialOptions = new FlowCollector.Aggregator.Tariscope.TariscopeAggregatorConfiguration()
                    {
                        AggregateMode = IPCollector.AggregateModeEnum.Both,
                        AggregatePort = true,
                        AggregateProtocol = false,
                        AggregateTime = AggregateTimeModeEnum.AggregateMinutes,
                        OnlineCharging = false
                    };
                }
            }
        }
        FlowCollector.Aggregator.Tariscope.TariscopeAggregatorConfiguration SpecialOptions;

        /// <summary>
        /// Assumes Configuration has already been set. Loading failures are logged and Start
        /// returns false.
        /// </summary>
        public override bool Start()
        {
            // Start rewrites the connection string with the entry assembly's name as
            // ApplicationName before deriving the database connection string. A failed connection
            // test is only logged. Success depends on whether all three lookup tables loaded,
            // since each loader returns null on error. The timer is created before the worker
            // starts because the worker calls tmrWriteDatabase.Change when the buffer overflows.
            if (!m_IsRunning)
            {
                SqlConnectionStringBuilder scb = new SqlConnectionStringBuilder(Configuration.ConnectionString);
                scb.ApplicationName = System.Reflection.Assembly.GetEntryAssembly().GetName().Name;
                Configuration.ConnectionString = scb.ConnectionString;
                DatabaseConnectionString = TariscopeServiceRequests.GetDatabaseConnectionString(Configuration.ConnectionString);

                TestDatabaseConnection();
                InitializeTariscopeConfiguration();
                if (RouterEquipment is null || ExternalNetworks is null || InternalNetworks is null)
                    return false;
                InitializeDatabaseWriter();

                m_IsRunning = true;
                thrAgregator.Start();
                return true;
            }

            Logger.Error($"Aggregator is already running");
            return false;
        }
        /// <summary>
        /// Joins the worker so no record is added after the final flush, then disposes the timer to
        /// stop further periodic flushes. The last FlushToDatabase only starts a writer thread, so
        /// Stop returns before that upload finishes.
        /// </summary>
        public override bool Stop()
        {
            m_IsRunning = false;
            if (thrAgregator.IsAlive)
                thrAgregator.Join();

            if (tmrWriteDatabase is object)
            {
                tmrWriteDatabase.Dispose();
                tmrWriteDatabase = null;
            }
            FlushToDatabase();


            return true;
        }
        public override bool IsRunning()
        {
            return m_IsRunning;
        }

        /// <summary>
        /// Polls storage every 100 ms while m_IsRunning holds. Each record is keyed and summed into
        /// BufferedFlows under BufferLock, which the flush also takes when it swaps the buffer.
        /// </summary>
        private void ThreadAggegatorWorker()
        {
            try
            {
                while (m_IsRunning)
                {
                    // delay
                    Thread.Sleep(100);
                    // get flow records
                    List<FlowRecord> listRecords = FlowStorageInstance.GetRecords();
                    if (listRecords is null || listRecords.Count == 0)
                        continue;
                    Logger.Debug(() => $"Records: {listRecords.Count}");
                    foreach (FlowRecord rec in listRecords)
                    {
                        // get Router IP as string
                        if (RouterEquipment.TryGetValue(rec.ExporterAddress, out int pbx) == false)
                            continue;
                        else
                            Logger.Debug(() => $"Aggregating record: {rec}");

                        // The key starts from the record's own fields and is coarsened below:
                        // zeroed ports and protocol let flows that differ only in those fall into
                        // one bucket.
                        byte ProtocolIDTemplate = rec.ProtocolID;
                        UInt32 _NextHopIP = rec.NextHopIP;
                        UInt32 _IPv4SrcAddr = rec.ipv4SrcAddr;
                        UInt32 _IPv4DstAddr = rec.ipv4DstAddr;
                        UInt16 _srcPort = 0;
                        UInt16 _dstPort = 0;
                        byte _ProtocolID = 0;

                        if (SpecialOptions.AggregatePort)
                        {
                            _srcPort = 0;
                            _dstPort = 0;
                        }
                        else
                        {
                            _srcPort = rec.SrcPort;
                            _dstPort = rec.DstPort;
                        }
                        if (SpecialOptions.AggregateProtocol)
                            _ProtocolID = 0;
                        else
                            _ProtocolID = ProtocolIDTemplate;

                        // Each end is classified for this PBX: internal if inside an internal
                        // range, otherwise tagged with the first external range that contains it.
                        TariscopeNetworkInfo SrcNetworkInfo = GetFlowLocation(_IPv4SrcAddr, pbx);
                        TariscopeNetworkInfo DstNetworkInfo = GetFlowLocation(_IPv4DstAddr, pbx);

                        if (!SrcNetworkInfo.IsInternal || !DstNetworkInfo.IsInternal)
                        {
                            if (SrcNetworkInfo.IsInternal && !DstNetworkInfo.IsInternal)
                            {
                                if (SpecialOptions.AggregateMode == IPCollector.AggregateModeEnum.Networks)
                                    _IPv4DstAddr = DstNetworkInfo.NetworkIP;
                            }
                            else if (!SrcNetworkInfo.IsInternal && DstNetworkInfo.IsInternal)
                            {
                                if (SpecialOptions.AggregateMode == IPCollector.AggregateModeEnum.Networks)
                                    _IPv4SrcAddr = SrcNetworkInfo.NetworkIP;

                            }
                            else
                            {
                                if (SpecialOptions.AggregateMode == IPCollector.AggregateModeEnum.Networks)
                                {
                                    _IPv4DstAddr = DstNetworkInfo.NetworkIP;
                                    _IPv4SrcAddr = SrcNetworkInfo.NetworkIP;
                                }
                            }

                        }
                        // ItemTime is the record time truncated by AggregateTime, so records in
                        // the same slot share a key.
                        AggregatorKey Key = new AggregatorKey()
                        {
                            srcIP = _IPv4SrcAddr,
                            dstIP = _IPv4DstAddr,
                            srcPort = _srcPort,
                            dstPort = _dstPort,
                            Protocol = _ProtocolID,
                            NextHopIP = _NextHopIP,
                            ItemTime = AggregateTime(rec.RecordDate),
                            PbxId = pbx
                        };

                        lock (BufferLock)
                        {
                            // An existing bucket keeps the first record seen for the key, and the
                            // new record's OUT_BYTES, IN_BYTES and IN_PERMANENT_BYTES are summed
                            // into its fields. A new key stores rec itself.
                            if (BufferedFlows.TryGetValue(Key, out FlowRecord r))
                            {
                                AggregateProcessor.TryAggregateField(r.Fields, rec.Fields, TemplateType.OUT_BYTES, AggregationType.Sum);
                                AggregateProcessor.TryAggregateField(r.Fields, rec.Fields, TemplateType.IN_BYTES, AggregationType.Sum);
                                AggregateProcessor.TryAggregateField(r.Fields, rec.Fields, TemplateType.IN_PERMANENT_BYTES, AggregationType.Sum);
                            }
                            else
                            {
                                BufferedFlows.Add(Key, rec);
                                // Past MaxRecordsInBuffer, the timer is rescheduled to fire in 1
                                // ms and then resume its regular period, forcing an early flush.
                                // Its callback waits on BufferLock until this block exits.
                                if (BufferedFlows.Count > Configuration.MaxRecordsInBuffer)
                                {
                                    Logger.Warning($"Flush because too much records: {BufferedFlows.Count}");
                                    tmrWriteDatabase.Change(1, Configuration.DatabaseFlushInterval);
                                    Thread.Sleep(100);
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
            catch (Exception ex)
            {
                Logger.Exception("Aggregator thread", ex);
            }
        }

        /// <summary>
        /// Runs on its own thread per flush and owns the dictionary handed to it, which the worker
        /// can no longer reach after the swap.
        /// </summary>
        private void ThreadUploadRecords(Object FlowRecords)
        {
            Dictionary<AggregatorKey, FlowRecord> Dictionary = (Dictionary<AggregatorKey, FlowRecord>)FlowRecords;
            Logger.Info($"Upload records to Tariscope database {Dictionary.Count}");

            using (SqlConnection cn = new SqlConnection(DatabaseConnectionString))
            using (SqlCommand cmd = new SqlCommand(DDL_CreateTempTrafficTable, cn))
                try
                {
                    cn.Open();
                    // 1) create temporary table
                    cmd.ExecuteNonQuery();

                    // Creates the SqlBulkCopy with the Connection
                    SqlBulkCopy sqlBulk = new SqlBulkCopy(cn);
                    // Sets the destination table name
                    sqlBulk.DestinationTableName = DDL_TempTrafficTableName;

                    // 2) Creates and loads the datatable
                    using (DataTable table = CreateBulkInsertColumns())
                    {
                        // Every column except Octets (index 6) forms the key, matching the temp
                        // table's primary key, so Rows.Find in AddOrSumRow can spot duplicates.
                        table.PrimaryKey = new[] { table.Columns[0], table.Columns[1], table.Columns[2], table.Columns[3], table.Columns[4], table.Columns[5], table.Columns[7], table.Columns[8] };
                        // 3) format row method if needed
                        foreach (KeyValuePair<AggregatorKey, FlowRecord> item in Dictionary)
                        {
                            try
                            {
                                // get int32 from uint for src and dst addresses

                                // BitConverter.GetBytes(item.Key.srcIP) - returns 4 bytes array ip address (first byte - most significant, fouth byte - least significant)
                                // Because platform is Intel x86, little endian - first byte is least significant
                                // NetworkConverter.BytesToInt32 - is reverse conversion to handle multiplicator additions correctly
                                int src = NetworkConverter.BytesToInt32(BitConverter.GetBytes(item.Key.srcIP));
                                int dst = NetworkConverter.BytesToInt32(BitConverter.GetBytes(item.Key.dstIP));
                                int nexthop = NetworkConverter.BytesToInt32(BitConverter.GetBytes(item.Key.NextHopIP));
                                // Each bucket yields up to two rows: outBytes in the key's
                                // direction and inBytes with addresses and ports swapped. For
                                // A:1000→B:80 with 500 out and 2000 in, the rows are
                                // (A,1000,B,80,500) and (B,80,A,1000,2000), and a zero count adds
                                // no row. A swapped row can equal another bucket's row, hence
                                // AddOrSumRow.
                                if (item.Value.outBytes > 0)
                                {
                                    DataRow outrow = table.NewRow();
                                    outrow[0] = item.Key.PbxId;
                                    outrow[1] = item.Key.ItemTime;
                                    outrow[2] = src;
                                    outrow[3] = item.Key.srcPort;
                                    outrow[4] = dst;
                                    outrow[5] = item.Key.dstPort;
                                    outrow[6] = item.Value.outBytes;
                                    outrow[7] = item.Key.Protocol;
                                    outrow[8] = nexthop;
                                    AddOrSumRow(table, outrow);
                                }
                                if (item.Value.inBytes > 0)
                                {
                                    DataRow inrow = table.NewRow();
                                    inrow[0] = item.Key.PbxId;
                                    inrow[1] = item.Key.ItemTime;
                                    inrow[2] = dst;
                                    inrow[3] = item.Key.dstPort;
                                    inrow[4] = src;
                                    inrow[5] = item.Key.srcPort;
                                    inrow[6] = item.Value.inBytes;
                                    inrow[7] = item.Key.Protocol;
                                    inrow[8] = nexthop;
                                    AddOrSumRow(table, inrow);
                                }
                            }
                            catch (Exception ex)
                            {
                                Logger.Exception(ex);
                            }
                        }

                        Logger.Info($"bulk insert records to temp table: {table.Rows.Count} rows");
                        // 4) Send to SQL Temporary table
                        sqlBulk.WriteToServer(table);
                    }
                    // 5) Start MERGE 
                    Logger.Info($"SQL merge records");
                    using (SqlCommand mrgcmd = new SqlCommand(SQL_MERGETRAFFIC_QUERY, cn))
                    {
                        // Logs the number of rows the MERGE affected, counting updates and inserts
                        // together.
                        Logger.Info($"Merge complete: {mrgcmd.ExecuteNonQuery()}");
                    }

                    if (Logger.Loglevel >= Severity.LEVEL_DEBUG)
                        Logger.Info($"Complete sending to SQL Server {Dictionary.Count} records");
                }
                catch (Exception wexp)
                {
                    Logger.Exception(wexp);
                    // The failed batch goes back into the buffer, so the next flush sends it again.
                    lock (BufferLock)
                        foreach (KeyValuePair<AggregatorKey, FlowRecord> item in Dictionary)
                        {
                            // Keys that reached the new buffer in the meantime get the failed
                            // batch's byte counts summed in; other keys are re-added with their
                            // original records.
                            if (BufferedFlows.TryGetValue(item.Key, out FlowRecord r))
                            {
                                AggregateProcessor.TryAggregateField(r.Fields, item.Value.Fields, TemplateType.OUT_BYTES, AggregationType.Sum);
                                AggregateProcessor.TryAggregateField(r.Fields, item.Value.Fields, TemplateType.IN_BYTES, AggregationType.Sum);
                                AggregateProcessor.TryAggregateField(r.Fields, item.Value.Fields, TemplateType.IN_PERMANENT_BYTES, AggregationType.Sum);
                            }
                            else
                                BufferedFlows.Add(item.Key, item.Value);
                        }
                }
                finally
                {
                    // Clears only this batch's entries; records re-added to BufferedFlows after a
                    // failure stay referenced there.
                    Dictionary.Clear();
                }
        }

        /// <summary>
        /// Column order must follow the temp table's first nine columns, since SqlBulkCopy without
        /// column mappings matches by position. The identity ID column is left for the server to
        /// fill.
        /// </summary>
        static DataTable CreateBulkInsertColumns()
        {
            return new DataTable()
            {
                Columns = {
                { "PBXID", typeof(Int32)},
                { "StartDateTime", typeof(DateTime)},
                { "SrcIP", typeof(Int32)},
                { "SrcPort", typeof(Int32)},
                { "DstIP", typeof(Int32)},
                { "DstPort", typeof(Int32)},
                { "Octets", typeof(Int64)},
                { "Protocol", typeof(byte)},
                { "NextHop", typeof(Int32)}
                }
            };
        }

        /// <summary>
        /// Needs table.PrimaryKey to be set, because Rows.Find uses it. A row whose key already
        /// exists adds its Octets to the stored row instead of becoming a duplicate; for example,
        /// 500 plus 300 gives 800.
        /// </summary>
        private static void AddOrSumRow(DataTable table, DataRow row)
        {
            DataRow existing = table.Rows.Find(new object[] { row[0], row[1], row[2], row[3], row[4], row[5], row[7], row[8] });
            if (existing is object)
                existing[6] = (long)existing[6] + (long)row[6];
            else
                table.Rows.Add(row);
        }

        // Init Tariscope Aggregator configuration
        private void InitializeTariscopeConfiguration()
        {
            // Each loader catches its own errors and returns null. Only a connection failure
            // reaches this catch, and it leaves the three tables at their previous values.
            try
            {
                Logger.Debug("Loading equipment and network information from Tariscope database");
                using (SqlConnection cn = new SqlConnection(DatabaseConnectionString))
                {
                    cn.Open();
                    var controller = new TariscopeDbController(cn);
                    RouterEquipment = controller.LoadEquipmentList();
                    ExternalNetworks = controller.LoadExternalNetworks();
                    InternalNetworks = controller.LoadInternalPlan();
                }
                Logger.Debug("Aggregator equipment information loaded.");
            }
            catch (Exception ex)
            {
                Logger.Exception("LoadTariscopeInformation", ex);
            }
        }

        // Create database wiriter timer, which periodically writes data to database
        private void InitializeDatabaseWriter()
        {
            // The first flush runs after one DatabaseFlushInterval and then repeats with that
            // period on a thread-pool thread.
            tmrWriteDatabase = new System.Threading.Timer(this.FlushToDatabase, null, Configuration.DatabaseFlushInterval, Configuration.DatabaseFlushInterval);
        }

        // Timer callback - queue records to separate thread which deals with sqlServer
        private void FlushToDatabase()
        {
            try
            {
                // The count is first checked without the lock as a quick test. The swap happens
                // under BufferLock, so the worker's next add lands in the new dictionary. Each
                // flush starts its own writer thread, so uploads can overlap when one outlasts the
                // interval.
                if (BufferedFlows.Values.Count > 0)
                {
                    Logger.Debug($"Flushing to database");
                    Dictionary<AggregatorKey, FlowRecord> dictionaryToUpload;
                    lock (BufferLock)
                    {
                        dictionaryToUpload = BufferedFlows;
                        BufferedFlows = new Dictionary<AggregatorKey, FlowRecord>();
                    }
                    if (dictionaryToUpload.Count <= 0) return;
                    Thread thwriter = new Thread(ThreadUploadRecords) { Name = $"DBWriter {dictionaryToUpload.Count}" };
                    thwriter.Start(dictionaryToUpload);
                }
            }
            catch (Exception ex)
            {
                Logger.Exception(ex);
            }
        }

        // Callback wrapper
        private void FlushToDatabase(Object param)
        {
            FlushToDatabase();
        }

        /// <summary>
        /// Only logs the outcome; it never throws, so Start continues even when the database is
        /// unreachable.
        /// </summary>
        private void TestDatabaseConnection()
        {
            try
            {
                using (SqlConnection cn = new SqlConnection(DatabaseConnectionString))
                {
                    cn.Open();
                    Logger.Status("SQL Server Connection established to: {0}", $"{cn.DataSource} ({cn.ServerVersion})\\{cn.Database}");
                }
            }
            catch (Exception ex)
            {
                Logger.CriticalError("SQL Server connection failed: {0}. Aggregator will try to reconnect automatically.", ex.Message);
            }
        }

        /// <summary>
        /// Scans this PBX's internal ranges in load order and returns true on the first hit; an
        /// unknown PBX id gives false.
        /// </summary>
        private bool IsInternalIP(uint IpV4Address, int pbxid)
        {
            if (Configuration.LogLevel == LogLevels.LogLevelDebug)
            {
                Logger.Debug("Got IP: {0} - {1}", IpV4Address.ToString(), AddressHelpers.IPv4ToString(IpV4Address));
                Logger.Debug("PBXID: {0}", pbxid);
            }
            if (InternalNetworks.TryGetValue(pbxid, out List<IpNetworkRange> list))
            {
                foreach (IpNetworkRange x in list)
                    if (x.IsIpInRange(IpV4Address))
                        return true;
            }
            return false;
        }

        /// <summary>
        /// Returns the first containing range in HashSet enumeration order, so with overlapping
        /// ranges which one wins is not fixed. No match, or an unknown PBX, yields all zeros.
        /// </summary>
        private TariscopeNetworkInfo GetNetworkByAddr(UInt32 ip, int PBXID)
        {
            if (ExternalNetworks.TryGetValue(PBXID, out HashSet<IpNetworkRange> list))
            {
                foreach (IpNetworkRange x in list)
                    if (x.IsIpInRange(ip))
                        return x.GetNetworkInfo();
            }
            return new TariscopeNetworkInfo(0, 0, 0, false);
        }

        /// <summary>
        /// Internal addresses keep their own address with zone and category 0; everything else goes
        /// to the external lookup.
        /// </summary>
        TariscopeNetworkInfo GetFlowLocation(UInt32 addrref, int PBXID)
        {
            if (IsInternalIP(addrref, PBXID))
                return new TariscopeNetworkInfo(addrref, 0, 0, true);
            else
                return GetNetworkByAddr(addrref, PBXID);
        }

        /// <summary>
        /// Truncates to a slot. For example, 10:37:42 gives 10:37:00 with AggregateSeconds,
        /// 10:30:00 with DecaMinutes, 10:00:00 with Minutes, and midnight with Alltime.
        /// Milliseconds are kept only with NoAggregate.
        /// </summary>
        DateTime AggregateTime(DateTime RecordTime)
        {
            switch (SpecialOptions.AggregateTime)
            {
                case AggregateTimeModeEnum.NoAggregate:
                    return RecordTime;
                case AggregateTimeModeEnum.AggregateSeconds:
                    return RecordTime.AddTicks(-(RecordTime.Ticks % TimeSpan.TicksPerMinute));
                case AggregateTimeModeEnum.AggregateDecaMinutes:
                    // Unary minus binds before %, so at 10:37:42 this is AddMinutes(-37 % 10) =
                    // AddMinutes(-7) after the seconds are cut, giving 10:30:00.
                    return RecordTime.AddTicks(-(RecordTime.Ticks % TimeSpan.TicksPerMinute)).AddMinutes(-RecordTime.Minute % 10);
                case AggregateTimeModeEnum.AggregateMinutes:
                    return RecordTime.AddTicks(-(RecordTime.Ticks % TimeSpan.TicksPerHour));
                case AggregateTimeModeEnum.AggregateAlltime:
                    return RecordTime.Date;
                default:
                    return RecordTime;
            }
        }
    }
}
