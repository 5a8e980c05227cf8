/*
 * Tracks each device's live calls and keeps recently ended calls visible for about 30 seconds.
 * Load fetches the current calls from the device connection, converts each one and compares the
 * list with the previous snapshot. Both snapshots live in static caches shared by every instance.
 * Calls that vanished since the last Load are marked Closed, time-stamped and returned after the
 * live ones. Drop ends a call by numeric ID, and Dispose releases the connection.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using QuataRo.Tariscope.Common;
using QuataRo.Tariscope.WebAdministration.Models;
using QuataRo.Tariscope.WebAdministration.Models.Helpers;
using QuataRo.Tariscope.WebAdministration.Models.Observers;
using QuataRo.Tariscope.WebAdministration.TCX;
using QuataRo.Tariscope.WebAdministration.TCX.Models.TCX;

namespace QuataRo.Tariscope.WebAdministration.Managers.Observers
{
    public class TCXActiveCallsManager : IDisposable
    {
        readonly TCXConnection connection;

        readonly int DeviceID;

        /// <summary>
        /// Recently closed calls per device, each stamped with the time it was added so it can
        /// expire.
        /// </summary>
        static readonly Dictionary<int, List<ObserverActiveCallCacheModel>> CacheClosed = new Dictionary<int, List<ObserverActiveCallCacheModel>>();
        static readonly Dictionary<int, List<TelephonyConnection>> CacheActive = new Dictionary<int, List<TelephonyConnection>>();
        /// <summary>
        /// Guards both static caches. Load holds it for its whole body, including the remote fetch.
        /// </summary>
        static readonly object CacheLock = new object();

        public TCXActiveCallsManager(int DeviceID)
        {
            this.DeviceID = DeviceID;
            connection = TCXConnectionFactory.GetConnection(this.DeviceID);
        }

        public List<TelephonyConnection> Load()
        {
            // With no connection from the factory, the caller gets an empty list and the caches
            // are left untouched.
            if (connection == null)
            {
                return new List<TelephonyConnection>();
            }

            List<TelephonyConnection> result = new List<TelephonyConnection>();
            lock (CacheLock)
            {
            // The previous snapshot is kept before it is replaced by a fresh list, so the
            // comparison below sees what the last Load returned.
            var ActiveCache = CacheActive.ContainsKey(DeviceID) ? CacheActive[DeviceID] : new List<TelephonyConnection>();
            if (CacheActive.ContainsKey(DeviceID))
            {
                CacheActive[DeviceID] = new List<TelephonyConnection>();
            }
            else
            {
                CacheActive.Add(DeviceID, new List<TelephonyConnection>());
            }

            List<ActiveCallModel> INF_RESULT = connection.GetActiveCalls().list;

            foreach (var currConnection in INF_RESULT)
            {
                var telephonyConnection = ActiveConnectionProcessor.GetTelephonyConnection(currConnection, DeviceID);
                result.Add(telephonyConnection);

                CacheActive[DeviceID].Add(telephonyConnection);
            }

            if (CacheClosed.ContainsKey(DeviceID))
            {
                // Expired entries are pruned. A call closed 29 seconds ago is still returned, and
                // one closed 31 seconds ago is removed.
                CacheClosed[DeviceID].RemoveAll(x => x.AddedTime < DateTime.Now.AddSeconds(-30));
            }
            else
            {
                CacheClosed.Add(DeviceID, new List<ObserverActiveCallCacheModel>());
            }

            if (ActiveCache.Count > 0)
            {
                // TelephonyConnectionComparer decides equality here. Entries of the previous
                // snapshot that are missing from the current one are calls that ended since the
                // last Load.
                foreach (var connectionCache in ActiveCache.Except(result, new TelephonyConnectionComparer()))
                {
                    connectionCache.Status = ActiveConnectionStatus.Closed;

                    ObserverActiveCallCacheModel item =
                           new ObserverActiveCallCacheModel()
                           {
                               AddedTime = DateTime.Now,
                               Content = connectionCache
                           };

                    // The disconnect time is when Load noticed the call was gone, not when the
                    // call actually ended.
                    item.Content.DisconnectTime = item.AddedTime;

                    CacheClosed[DeviceID].Add(item);
                }
            }

            foreach (var item in CacheClosed[DeviceID])
            {
                result.Add(item.Content);
            }            

            return result;
            }
        }

        public void Drop(string ID)
        {
            if (connection != null)
            {
                // Non-numeric IDs are ignored without any error.
                if (int.TryParse(ID, out int IDConv))
                {
                    connection.DropCall(IDConv);
                }
            }
        }

        public void Dispose()
        {
            if (connection != null)
            {
                connection.Dispose();
            }
        }
    }
}
