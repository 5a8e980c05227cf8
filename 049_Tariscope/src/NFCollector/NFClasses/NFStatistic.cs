/*
 * Buffers one DataTable row per flow record and bulk-copies the buffered rows into the IPStatistic
 * table. Insert fills rows under a lock. The first time it sees an exporter or an interface, it
 * registers it through a stored procedure and caches the result. When the buffer is full, or when
 * the repeating flush timer fires, the table is swapped for a fresh one under the same lock, and
 * the old table is written on a new thread with its own connection. A separate timer runs the
 * database's statistic aggregation once an hour, after first asking the database whether it may
 * run.
 */
using System;
using System.Data;
using FlowCollector;
using System.Data.SqlTypes;
using System.Data.SqlClient;
using System.Threading;
using System.Timers;
using System.Collections.Generic;

namespace NFCollector.NFClasses
{
    public class NFStatistic
    {
        private DataTable FlowsStats;
        private readonly object FlowsStatsLock = new object();
        private String SqlConnectionString;

        /// <summary>
        /// Maps an exporter's IPv4 address, as a number, to the device ID returned by the database;
        /// only InsertNewEquipment fills it.
        /// </summary>
        private Dictionary<UInt32, int> EquipmentByIP = new Dictionary<UInt32, int>();
        /// <summary>
        /// Holds the interfaces already registered in the database; MaxInterfacesCount limits its
        /// count.
        /// </summary>
        private Dictionary<InterfaceKey, bool> ActiveInterfaces = new Dictionary<InterfaceKey,bool>();


        private System.Threading.Timer tmrAggregator;
        private System.Timers.Timer tmrStatsFlush;

        public Int32 MaxRecordsInBuffer { get; set; }
		
        /// <summary>
        /// A value of -1 turns the interface limit off; the default Int32.MaxValue lets every
        /// interface through.
        /// </summary>
        public Int32 MaxInterfacesCount { get; set; }
		
        /// <summary>
        /// This value is read once, when the constructor creates the flush timer, so changing it
        /// later does not change the interval.
        /// </summary>
        public Int32 DatabaseFlushTimeout { get; set; }


        public NFStatistic(string ConnectionString)
        {
            this.SqlConnectionString = ConnectionString;
            MaxRecordsInBuffer = 200;
            MaxInterfacesCount = Int32.MaxValue;
            DatabaseFlushTimeout = 20000;

            // The defaults above must be set first, because InitAggregateTimer builds the flush
            // timer from DatabaseFlushTimeout.
            InitTable();
            InitAggregateTimer();
        }

        private void InitTable()
        {
            FlowsStats = new DataTable();
            try
            {
                DataColumnCollection DataColumns = FlowsStats.Columns;
                // Insert fills columns by index 0 to 20, and SqlBulkCopy without column mappings
                // maps by position, so this order must match both Insert and the IPStatistic
                // table.
                DataColumns.Add(new DataColumn("ID", typeof(SqlGuid)));
                // Columns added without a type hold strings, so values such as the device ID are
                // converted on assignment.
                DataColumns.Add(new DataColumn("DeviceID"));
                DataColumns.Add(new DataColumn("PacketDT"));
                DataColumns.Add(new DataColumn("srcip"));
                DataColumns.Add(new DataColumn("destip"));
                DataColumns.Add(new DataColumn("srcport", typeof(UInt16)));
                DataColumns.Add(new DataColumn("destport", typeof(UInt16)));
                DataColumns.Add(new DataColumn("protocolIID"));
                DataColumns.Add(new DataColumn("TOS"));
                DataColumns.Add(new DataColumn("bytesIn", typeof(SqlInt64)));
                DataColumns.Add(new DataColumn("bytesOut", typeof(SqlInt64)));
                DataColumns.Add(new DataColumn("deltatime"));
                DataColumns.Add(new DataColumn("InputInterface"));
                DataColumns.Add(new DataColumn("OutputInterface"));
                DataColumns.Add(new DataColumn("FlowDirection", typeof(SqlBoolean)));
                DataColumns.Add(new DataColumn("IsNew", typeof(SqlBoolean)));
                DataColumns.Add(new DataColumn("InPkts", typeof(SqlInt32)));
                DataColumns.Add(new DataColumn("OutPkts", typeof(SqlInt32)));
                DataColumns.Add(new DataColumn("srcmac", typeof(String)));
                DataColumns.Add(new DataColumn("dstmac", typeof(String)));
                DataColumns.Add(new DataColumn("ipv4nexthop"));
            }
            catch (Exception ex) 
            {
                throw new Exception("Initialize: " + ex.Message);
            }
        }

        private void InitAggregateTimer()
        {
            // The due time is 0, so the first aggregation check runs right after construction and
            // then every 3600000 ms, which is one hour.
            tmrAggregator = new System.Threading.Timer(AggregateStatistic_Elapsed, null, 0, 3600000);
            // A System.Timers.Timer repeats by default, so a flush starts every
            // DatabaseFlushTimeout ms (20 seconds by default) even when the table is empty; the
            // writer skips empty tables.
            tmrStatsFlush = new System.Timers.Timer(DatabaseFlushTimeout);
            tmrStatsFlush.Elapsed += new ElapsedEventHandler(tmrStatsFlush_Elapsed);
            tmrStatsFlush.Start();
        }
		
        private void tmrStatsFlush_Elapsed(object sender, ElapsedEventArgs e)
        {
            StartNewBulkCopyThread();
        }

        private void AggregateStatistic_Elapsed(object prm)
        {
            using (SqlConnection sc = new SqlConnection(SqlConnectionString))
            {
                try
                {
                    Logger.Debug("Validating database before aggregation");
                    sc.Open();
                    SqlCommand cmd = MSSQL.NewCommand(sc, "ab_statistic_can_aggregate", true);
                    // The database decides from the current time whether aggregation may run now.
                    cmd.Parameters["@dt"].Value = new SqlDateTime(DateTime.Now);
                    object result = cmd.ExecuteScalar();
                    // The scalar must print as True or False; any other text makes Boolean.Parse
                    // throw, and that exception is logged and this run is skipped.
                    if (result != null && Boolean.Parse(result.ToString()))
                    {
                        Logger.Debug("Aggregation start");
                        cmd = new SqlCommand("ab_statistic_aggregate", sc);
                        cmd.CommandType = CommandType.StoredProcedure;
                        // 1200 seconds, which is twenty minutes, for the aggregation procedure.
                        cmd.CommandTimeout = 1200;
                        cmd.ExecuteNonQuery();
                    }
                }
                catch (Exception ex)
                {
                    Logger.Exception(ex);
                }
                Logger.Debug("Aggregation finish");
            }
        }

        public void Insert(FlowRecord record)
        {
            try
            {
                try
                {
                    // Locks a dedicated object; StartNewBulkCopyThread swaps FlowsStats under
                    // the same lock, so a row never lands in a table that is already being
                    // written.
                    lock (FlowsStatsLock)
                    {
                        // The registration calls inside this lock go to the database, so a new
                        // exporter or interface holds up other inserts and buffer swaps until the
                        // call returns.
                        DataRow row = FlowsStats.NewRow();
                        UInt32 EquipmentIp = AddressHelpers.AddressToUInt(record.FlowExporter.Address);

                        int DeviceId = -1;
                        // TryGetValue writes 0 when the address is missing, so the -1 above is
                        // always replaced and 0 here means an exporter that is not yet registered.
                        EquipmentByIP.TryGetValue(EquipmentIp, out DeviceId);
                        if (DeviceId == 0)
                        {
                            // If registration fails the whole record is dropped, and nothing has
                            // been added to the table yet.
                            if (!InsertNewEquipment(EquipmentIp))
                                return;
                            EquipmentByIP.TryGetValue(EquipmentIp, out DeviceId);
                        }

                        row[0] = new SqlGuid(Guid.NewGuid());
                        row[1] = DeviceId;
                        row[2] = record.RecordDate;
                        row[3] = record.ipv4SrcAddr;
                        row[4] = record.ipv4DstAddr;
                        row[5] = record.SrcPort;
                        row[6] = record.DstPort;
                        row[7] = record.ProtocolID;
                        row[8] = record.TypeOfService;
                        row[9] = new SqlInt64((long)record.inBytes);
                        row[10] = new SqlInt64((long)record.outBytes);
                        row[16] = (int)record.InPKTS;
                        row[17] = (int)record.OutPKTS;

                        // When GetHexString returns null, the cell gets DBNull.
                        row[18] = NetworkConverter.GetHexString(record.TryGetField(TemplateType.IN_SRC_MAC)) ?? (object)DBNull.Value;
                        row[19] = NetworkConverter.GetHexString(record.TryGetField(TemplateType.IN_DST_MAC)) ?? (object)DBNull.Value;
                        row[20] = record.NextHopIP;

                        UInt32 DeltaTime = record.GetDeltaSeconds();
                        // The value is unsigned, so this only turns 0 into 1; a flow that starts
                        // and ends in the same second is stored with a one-second duration.
                        DeltaTime = DeltaTime <= 0 ? 1 : DeltaTime;
                        row[11] = DeltaTime; 

                        // Each interface is checked against the limit before it is registered, and
                        // a rejected interface drops the whole record.
                        if (MaxInterfacesCount != -1 && IsInterfaceLimitReached(record.InputInterfaceID, EquipmentIp))
                            return;
                        row[12] = record.InputInterfaceID;
                        InsertInterface(record.InputInterfaceID, EquipmentIp);

                        if (MaxInterfacesCount != -1 && IsInterfaceLimitReached(record.OutputInterfaceID, EquipmentIp))
                            return;
                        row[13] = record.OutputInterfaceID;
                        InsertInterface(record.OutputInterfaceID, EquipmentIp);
						
                        // The text of Direction must parse as a SqlBoolean; otherwise the
                        // exception drops this record.
                        row[14] = SqlBoolean.Parse(record.Direction.ToString());
                        row[15] = SqlBoolean.True;

                        FlowsStats.Rows.Add(row);
                    }
                }
                catch (Exception e)
                {
                    // Any failure drops only the current record; the row is added last, so
                    // buffered rows stay intact.
                    Logger.Exception(e);
                    return;
                }

                Logger.Debug("Statistics records to insert: {0} with limit: {1}", FlowsStats.Rows.Count, MaxRecordsInBuffer);

                // This check runs outside the lock. With the default limit of 200, the insert that
                // brings the table to 200 rows starts the flush.
                if (FlowsStats.Rows.Count >= MaxRecordsInBuffer)
                {
                    StartNewBulkCopyThread();
                }
            }
            catch (Exception e)
            {
                Logger.Exception(e);
            }
        }

        private void FlushStatisticsToDatabase(object param)
        {
            DataTable FlowStats = (DataTable)param;
            // This runs on its own thread and connection; a failed copy is logged and its rows are
            // not kept.
            if (FlowStats != null && FlowStats.Rows.Count > 0)
            {
                try
                {
                    using (SqlConnection sc = new SqlConnection(SqlConnectionString))
                    {
                        sc.Open();
                        SqlBulkCopy bulkCopy = new SqlBulkCopy(sc);
                        bulkCopy.DestinationTableName = "IPStatistic";
                        bulkCopy.WriteToServer(FlowStats);
                        bulkCopy.Close();
                        Logger.Debug("{0} statistics records where inserted to database", FlowStats.Rows.Count);
                    }
                }
                catch (Exception e)
                {
                    Logger.Exception(e);
                }
            }
        }

        private bool InsertNewEquipment(UInt32 EquipmentIP)
        {
            try
            {
                // An exporter that is already cached returns true without a database call.
                if (!EquipmentByIP.ContainsKey(EquipmentIP))
                {
                    using (SqlConnection sc = new SqlConnection(SqlConnectionString))
                    {
                        sc.Open();
                        SqlCommand EquipmentCmd = MSSQL.NewCommand(sc, "ab_statistic_insert_router", true);
                        EquipmentCmd.Parameters["@devip"].Value = EquipmentIP;
                        EquipmentCmd.Parameters["@name"].Value = AddressHelpers.IPv4ToString(EquipmentIP);
                        EquipmentCmd.Parameters["@groupid"].Value = 1;
                        EquipmentCmd.ExecuteNonQuery();

                        // The new device ID is read from the command's first parameter after the
                        // procedure has run.
                        EquipmentByIP.Add(EquipmentIP, (int)EquipmentCmd.Parameters[0].Value);
                    }
                }
                return true;
            }
            catch (Exception ex)
            {
                Logger.Exception(ex);
                return false;
            }
        }

        private void InsertInterface(Int32 InterfaceNumber, UInt32 EquipmentIP)
        {
            InterfaceKey key = new InterfaceKey();
            key.EquipmentIP = EquipmentIP;
            key.InterfaceNumber = InterfaceNumber;

            try
            {
                // A known interface skips the database. On failure the key is not cached, so the
                // next record with this interface tries again, and either way the row keeps the
                // interface number.
                if (!ActiveInterfaces.ContainsKey(key))
                {
                    using (SqlConnection sc = new SqlConnection(SqlConnectionString))
                    {
                        sc.Open();
                        SqlCommand InterfaceCmd = MSSQL.NewCommand(sc, "ab_statistic_insert_interface", true);
                        InterfaceCmd.Parameters["@inumber"].Value = InterfaceNumber;
                        InterfaceCmd.Parameters["@iname"].Value = "Inf" + InterfaceNumber.ToString() + " (" + AddressHelpers.IPv4ToString(EquipmentIP) + ")";
                        InterfaceCmd.Parameters["@devip"].Value = EquipmentIP;
                        InterfaceCmd.ExecuteNonQuery();

                        ActiveInterfaces.Add(key, true);
                    }
                }
            }
            catch (Exception ex)
            {
                Logger.Exception(ex);
            }
        }

        private bool IsInterfaceLimitReached(Int32 InterfaceNumber, UInt32 EquipmentIP)
        {
            InterfaceKey key = new InterfaceKey();
            key.EquipmentIP = EquipmentIP;
            key.InterfaceNumber = InterfaceNumber;
            // A known interface always passes. A new one is rejected only when more than
            // MaxInterfacesCount are registered: with a limit of 10, a new interface is accepted
            // when 10 are registered and rejected when 11 are, so at most 11 can exist.
            return !ActiveInterfaces.ContainsKey(key) && ActiveInterfaces.Count > MaxInterfacesCount;
        }

        private void StartNewBulkCopyThread() 
        {
            try
            {
                DataTable Stored;
                lock (FlowsStatsLock)
                {
                    // From here on only the writer thread uses the old table. InitTable runs
                    // inside the lock, so Insert never sees a table that is only partly built.
                    Stored = FlowsStats;
                    InitTable();
                }

                Thread StatsWriter = new Thread(FlushStatisticsToDatabase);
                StatsWriter.Name = "Statistic bulk copy";
                StatsWriter.Start(Stored);
            }
            catch (Exception ex)
            {
                Logger.Exception(ex);
            }
        }
    }
}
