/*
 * Merges incoming flow records that share a key and then writes them to an external store. A
 * background thread polls the collector storage once a second and folds each record into a
 * buffered dictionary keyed by FlowKey. Either a one-shot timer or a size limit hands the whole
 * buffer to a new writer thread. Under a lock the buffer is swapped for an empty one, so merging
 * goes on while the old batch is written. Configuration must be assigned before Start, which reads
 * the storage settings and the flush interval from it. A failed connect is retried once a minute
 * by a separate timer.
 */
using System;
using System.Data;
using System.Threading;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using FlowCollector.Aggregator.Standalone;
using IPCollector;

namespace FlowCollector.Aggregator
{  
    /// <summary>
    /// Игтегрированный алгоритм агрегации
    /// </summary>
    class StandaloneAggregator : IFlowAggregator, IDisposable
    {
        private const int ONE_SECOND_TIMEOUT = 1000;

        private readonly FlowsStorage StorageInstance;
        /// <summary>
        /// This dictionary is replaced with a new one on each save; merging and the swap both hold
        /// BufferedFlowsLock.
        /// </summary>
        private Dictionary<FlowKey, FlowRecord> BufferedFlows;
        private readonly object BufferedFlowsLock = new object();
        private Thread thrAggregator;
        private bool IsWorking;
        private ManualResetEvent ForceAggregate;
        private List<TemplateType> AggregateKeyFields;
        private StorageBase ExternalStorage { get; set; }
        private Timer tmrFlush;
        /// <summary>
        /// This field is non-null only while a reconnect is pending; the writer thread checks it so
        /// that it does not start a second retry cycle.
        /// </summary>
        private Timer tmrReconnectStorage;
        private FlowCollectorConfig _collectorConfig;
        private StandaloneAggregatorConfiguration _standaloneAggregatorConfiguration;

        public StandaloneAggregator(FlowsStorage StorageInstance,ManualResetEvent mevent)
            : base(StorageInstance,mevent)
        {
            this.thrAggregator = new Thread(ThreadFunction);
            this.thrAggregator.Name = "Aggregator";
            this.ForceAggregate = mevent;
            this.StorageInstance = StorageInstance;
        }

        public override bool Start()
        {
            this.ExternalStorage = StorageFactory.GetStorage(_standaloneAggregatorConfiguration.Storage);
            StartStorage();
            IsWorking = true;
            thrAggregator.Start();
            // This is a one-shot timer. tmrFlush_Elapsed re-arms it after each save, so the
            // interval counts from the end of the previous flush callback.
            tmrFlush = new Timer(tmrFlush_Elapsed, null, Configuration.DatabaseFlushInterval, Timeout.Infinite);
            return true;
        }

        /// <summary>
        /// В случае потери соединения с базой начинает каждую минуту
        /// пытаться подключиться 
        /// </summary>
        private void StartStorage()
        {
            try
            {
                ExternalStorage.Connect();
            }
            catch (Exception ex)
            {
                Logger.Error("Error opening storage: {0}. will retry every minute.", ex.Message);
                // Due in 60 seconds with no period; tmrReconnectStorage_Elapsed re-arms it after
                // each failed attempt.
                tmrReconnectStorage = new Timer(tmrReconnectStorage_Elapsed, null, 60000, Timeout.Infinite);
            }
        }

        private void tmrReconnectStorage_Elapsed(object state)
        {
            try
            {
                ExternalStorage.Connect();
                Logger.Status("Storage opened.");
                // Stopping and clearing the field lets a later failed write start a new retry
                // cycle through StartStorage.
                tmrReconnectStorage.Change(Timeout.Infinite, Timeout.Infinite);
                tmrReconnectStorage = null;
            }
            catch (Exception)
            {
                if (tmrReconnectStorage != null)
                {
                    tmrReconnectStorage.Change(60000, Timeout.Infinite);
                }
            }
        }
        
        /// <summary>
        /// Выполняет запись записей в БД по таймеру
        /// </summary>
        /// <param name="state"></param>
        private void tmrFlush_Elapsed(object state)
        {
            // SaveFlows only swaps the buffer and starts a writer thread, so the timer is re-armed
            // soon even when the batch is large.
            SaveFlows();
            tmrFlush.Change(Configuration.DatabaseFlushInterval, Timeout.Infinite);
        }

        public override bool Stop()
        {
            // The loop sees this only after its current sleep and batch, so the Join below can
            // wait about a second plus one merge pass.
            IsWorking = false;

            if (tmrFlush != null)
                tmrFlush.Change(Timeout.Infinite, Timeout.Infinite);

            try
            {
                thrAggregator.Join();
            }
            catch { }
            return true;
        }

        public override bool IsRunning()
        {
            return IsWorking;
        }

        public override FlowCollectorConfig Configuration
        {
            get 
            {
                return _collectorConfig;
            }
            set
            {
                _collectorConfig = value;
                // The list is rebuilt on every assignment. If a field name fails to parse, the
                // names parsed before it stay in the list and the four defaults are appended after
                // them.
                AggregateKeyFields = new List<TemplateType>();
                try
                {
                    // If the options fail to parse or a field name is not a TemplateType, the
                    // whole list falls back to the IPv4 and IPv6 source and destination addresses,
                    // and options that did not parse take their defaults.
                    _standaloneAggregatorConfiguration = Serializer.FromXml<StandaloneAggregatorConfiguration>(
                        _standaloneAggregatorConfiguration, Configuration.AggregatorSpecialOptions);
                    foreach (String fieldname in _standaloneAggregatorConfiguration.AggregateKeyFields)
                    {
                        // Enum.Parse must match a TemplateType member name and throws on an
                        // unknown one, which leads to the catch below.
                        AggregateKeyFields.Add((TemplateType)Enum.Parse(typeof(TemplateType), fieldname));
                    }
                }
                catch
                {
                    if (_standaloneAggregatorConfiguration == null)
                        _standaloneAggregatorConfiguration = new StandaloneAggregatorConfiguration();
                    // This order sets the key bytes. For an IPv4 record the IPv6 fields are absent
                    // and skipped, so the key is the 4-byte source followed by the 4-byte
                    // destination, and a flow from A to B gets a different key from one from B to
                    // A.
                    AggregateKeyFields.AddRange(new List<TemplateType> 
					{
						TemplateType.IPV6_SRC_ADDR,
						TemplateType.IPV6_DST_ADDR,
						TemplateType.IPV4_SRC_ADDR,
						TemplateType.IPV4_DST_ADDR
                    });
                }
            }
        }

        /// <summary>
        /// Слушает события записей появляющихся из коллектора
        /// </summary>
        /// <param name="parameters"></param>
        private void ThreadFunction(object parameters)
        {
            try
            {
                BufferedFlows = new Dictionary<FlowKey, FlowRecord>();
                while (IsWorking)
                {
                    // The sleep comes first, so the first batch is read about a second after
                    // Start, and each later batch covers about one second.
                    Thread.Sleep(ONE_SECOND_TIMEOUT);

                    // Получаем список записей из коллектора за секунду
                    List<FlowRecord> records = StorageInstance.GetRecords();
                    if (records != null && records.Count > 0)
                    {
                        Logger.Debug("Flow records arrived: {0}", records.Count);
                        // Агрегируем полученные  записи
                        lock (BufferedFlowsLock)
                        {
                            Logger.Debug("Records in aggregator buffer: {0}", BufferedFlows.Count);
                            foreach (FlowRecord record in records)
                            {
                                FlowKey TEMP_key = FlowKeyBuilder.GetFlowKey(record, this.AggregateKeyFields);
                                FlowRecord TEMP_RECORD;
                                // An empty key is never looked up and is added as its own entry;
                                // it hashes to a fresh counter value and equals nothing, so such
                                // records are never merged.
                                if (TEMP_key.HasValue() && BufferedFlows.TryGetValue(TEMP_key, out TEMP_RECORD))
                                {
                                    //так как в существующую запись добавляем новую то их ключи будут одинаковыми
                                    //что нам и нужно - агрегация на флете для записей с одним ключом
                                    AggregateProcessor.Aggregate(TEMP_RECORD, record);
                                    if (this.Configuration.LogLevel == LogLevels.DEBUG)
                                    {
                                        Logger.Debug(String.Format("{1} Record aggregated: {0}", TEMP_RECORD, BufferedFlows.Count));
                                    }
                                    continue;
                                }
                                else
                                {
                                    // The entry is stored under the key built from this first
                                    // record; later records with an equal key are folded into this
                                    // record object.
                                    BufferedFlows.Add(TEMP_key, record);
                                    if (this.Configuration.LogLevel == LogLevels.DEBUG)
                                    {
                                        Logger.Debug(String.Format("{1} Record appended: {0}", record, BufferedFlows.Count));
                                    }
                                    continue;
                                }
                            }
                        }
                        // The limit is checked once per batch, after merging, so the buffer can
                        // pass it by up to one batch; with a limit of 10000, a buffer at 10001 is
                        // flushed and one at 10000 is kept. A limit of zero or less turns this
                        // flush off.
                        if (this._standaloneAggregatorConfiguration.MaximumBufferedFlows > 0 &&
                            this.BufferedFlows.Count > this._standaloneAggregatorConfiguration.MaximumBufferedFlows)
                        {
                            Logger.Info("Maximum aggregator records in buffer reached. flushing it to database");
                            this.SaveFlows();
                        }
                    }
                }
                Logger.Status("Standalone aggregator stopped normally");
            }
            catch (ThreadAbortException)
            {
                Logger.Status("Standalone aggregator terminated");
            }
            catch (Exception ex)
            {
                // Any other exception ends the loop without changing IsWorking.
                Logger.Exception("Aggregator thread",ex);
            }
        }

        /// <summary>
        /// Запись записей в базу агрегированной порции записей
        /// </summary>
        private void SaveFlows()       
        {
            try
            {
                // The count is read without the lock only as a quick check; what must not overlap
                // with merging is the swap below.
                if (BufferedFlows.Count > 0)
                {
                    Dictionary<FlowKey, FlowRecord> TemporaryStorage;

                    //если текущая коллекция записей больше ноля то записываем её в временную беря блокировку
                    //и создаем новую коллекцию записей длиной ноль
                    lock (BufferedFlowsLock)
                    {
                        // From here on only the writer thread sees the old dictionary; the
                        // aggregation loop and the next save see only the new one.
                        TemporaryStorage = BufferedFlows;
                        BufferedFlows = new Dictionary<FlowKey, FlowRecord>();
                    }
                    
                    //запускаем новый поток для записи в БД
                    Thread FlowsWriter = new Thread(ThreadDBWriterFunction);
                    // The thread name carries the batch size and the start time, for diagnostics.
                    FlowsWriter.Name = String.Format("DBWriter: {0} timestamp: {1}", TemporaryStorage.Count, DateTime.Now);
                    
                    FlowsWriter.Start(TemporaryStorage);
                }
            }
            catch (Exception e)
            {
                Logger.Exception(e);
            }
        }

        /// <summary>
        ///  С помощью этого метода записи записываются в базу автономным потоком
        /// </summary>
        /// <param name="param"></param>
        private void ThreadDBWriterFunction(object param)
        {
            Dictionary<FlowKey, FlowRecord> FlowsForWrite = (Dictionary<FlowKey, FlowRecord>)param;

            // A batch is written only while the storage reports ConnectionState.Open. Otherwise
            // this batch is not written, and a reconnect cycle starts unless one is already
            // pending.
            if (ExternalStorage != null && ExternalStorage.State == ConnectionState.Open)
            {
                try
                {
                    // A failure in either call is logged and the batch is not tried again.
                    ExternalStorage.AppendRecords(new List<FlowRecord>(FlowsForWrite.Values));
                    ExternalStorage.WriteBuffer();
                }
                catch (Exception ex)
                {
                    Logger.Exception(ex);
                }
            }
            else if(ExternalStorage != null && this.tmrReconnectStorage == null)
            {
                StartStorage();
            }
        }

        public void Dispose()
        {
            // Stop is skipped when the loop has already been stopped, so Join is not repeated.
            if (IsWorking)
            {
                this.Stop();
            }

            if (tmrFlush != null)
            {
                tmrFlush.Dispose();
            }
        }
    }
}
