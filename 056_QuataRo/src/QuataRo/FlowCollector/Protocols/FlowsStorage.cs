namespace QuataRo.FlowCollector.Protocols
{
    using Configuration;
    using System;
    using System.Collections.Generic;

    /// <summary>
    /// Class for holding a list of FlowRecord objects.
    /// </summary>
    public class FlowsStorage
    {
        private List<FlowRecord> _records;
        public bool IsCollectorTerminated;
        private int _MaxRecordsCount;
        /// <summary>
        /// Initialize a new instance of the storage class.
        /// By default, MaxRecordsCount is 10 millions.
        /// </summary>
        public FlowsStorage()
        {
            _records = new List<FlowRecord>(100);
            MaxRecordsCount = 10 * (int)Math.Pow(10, 6);
        }
        /// <summary>
        /// Gets or sets the maximum allowed size of the storage list,
        /// where if the records count exceeds this limit,
        /// the list is reinitialized.
        /// </summary>
        public int MaxRecordsCount
        {
            get { return _MaxRecordsCount; }
            set { _MaxRecordsCount = value; }
        }
        /// <summary>
        /// Adds a new record to the storage.
        /// </summary>
        /// <param name="newRecord"></param>
        public void AddRecord(FlowRecord newRecord)
        {
            lock (this)
            {
                _records.Add(newRecord);
                if(_records.Count > MaxRecordsCount) 
                {
                    _records = new List<FlowRecord>(100);
                }
            }
        }
        /// <summary>
        /// Gets the list of records then clear.
        /// </summary>
        /// <returns>Flow records list object.</returns>
        public List<FlowRecord> GetRecords()
        {
            lock (this)
            {
                if (_records.Count > 0)
                {
                    var data = _records;
                    _records = new List<FlowRecord>(100);
                    return data;
                }

                return null;
            }
        }//GetRecords
        /// <summary>
        /// Gets  list copy of the records, without emptying the list.
        /// </summary>
        /// <returns>Flow records list object.</returns>
        public List<FlowRecord> GetRecordsCopy()
        {
            List<FlowRecord> data = null;
            if (_records.Count > 0)
            {
                lock (this)
                {
                    data = new List<FlowRecord>(_records);
                }
            }

            return data;
        }//GetRecordsCopy
        /// <summary>
        /// Gets the current records list count.
        /// </summary>
        public int RecordsCount
        {
            get { return _records.Count; }
        }//RecordsCount
    }//FlowsStorage
}
