/*
 * Status snapshot of one observer profile: its times, connection flags, PBX details and call
 * intervals, condensed by State into a single number from 1 to 4.
 */
using System;

namespace QuataRo.Tariscope.WebAdministration.Models.Observers
{
    public class ObserverServerItem
    {
        public string ProfileName { get; set; }
        public int EquipmentId { get; set; }
        public DateTime Start { get; set; }
        public DateTime LastCDR { get; set; }
        public DateTime LastCall { get; set; }
        public bool IsDatasourceConnected { get; set; }
        public bool IsDatabaseConnected { get; set; }
        public bool IsOnline { get; set; }
        public string? PbxName { get; set; }
        public string PbxType { get; set; }
        public int RealCallsInterval { get; set; }
        public int PredictedCallsInterval { get; set; }
        public bool IsRemote { get; set; }
        public bool IsServiceExist { get; set; }

        /// <summary>
        /// Computed from the flags on every read, not stored; remote items ignore IsServiceExist,
        /// so online gives 1 and offline gives 4.
        /// </summary>
        public int State
        {
            get
            {
                if (IsRemote)
                {
                    if (!IsOnline)
                    {
                        return 4;
                    }
                    else
                    {
                        return 1;
                    }
                }

                // Local items: online with service gives 1, online without gives 2, offline with
                // service gives 3, and offline without gives 4.
                if (IsOnline && IsServiceExist)
                {
                    return 1;
                }
                else if (IsOnline && !IsServiceExist)
                {
                    return 2;
                }
                else if (!IsOnline && IsServiceExist)
                {
                    return 3;
                }
                else
                {
                    return 4;
                }
            }
        }
    }
}
