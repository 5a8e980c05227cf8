/*
 * Keeps two maps keyed by device ID, one of cookie collections and one of base URLs. The update
 * methods insert or overwrite an entry. For an unknown device the getters return null or an empty
 * string. ResetData removes a device from both maps in one locked step.
 */
using System.Collections.Generic;
using System.Net;

namespace QuataRo.Tariscope.WebAdministration.TCX
{
    /// <summary>
    /// Per-device session cookies and base URLs held for the process lifetime. Access to the
    /// dictionaries is serialised by a single lock, so concurrent workers can share them.
    /// </summary>
    public static class ConnectionCollector
    {
        private static readonly object SyncRoot = new object();

        private static Dictionary<int, CookieCollection?> Connections = new Dictionary<int, CookieCollection?>();

        private static Dictionary<int, string> BaseURLs = new Dictionary<int, string>();

        public static CookieCollection? GetCookie(int DeviceID)
        {
            lock (SyncRoot)
            {
            if (Connections.ContainsKey(DeviceID))
            {
                return Connections[DeviceID];
            }
            return null;
            }
        }

        public static void UpdateCookie(int DeviceID, CookieCollection? Cookie)
        {
            lock (SyncRoot)
            {
            if (Connections.ContainsKey(DeviceID))
            {
                Connections[DeviceID] = Cookie;
            } else
            {
                Connections.Add(DeviceID, Cookie);
            }
            }
        }

        public static string GetBaseURL(int DeviceID)
        {
            lock (SyncRoot)
            {
            if (BaseURLs.ContainsKey(DeviceID))
            {
                return BaseURLs[DeviceID];
            }
            return string.Empty;
            }
        }

        public static void UpdateBaseURL(int DeviceID, string BaseURL)
        {
            lock (SyncRoot)
            {
            if (BaseURLs.ContainsKey(DeviceID))
            {
                BaseURLs[DeviceID] = BaseURL;
            } else
            {
                BaseURLs.Add(DeviceID, BaseURL);
            }
            }
        }

        /// <summary>
        /// Only the key is checked, so this is true even when the stored collection is null or
        /// empty.
        /// </summary>
        public static bool HasConnection(int DeviceID)
        {
            lock (SyncRoot)
            {
                return Connections.ContainsKey(DeviceID);
            }
        }

        /// <summary>
        /// Requires a stored, non-null collection with at least one cookie. Storing null through
        /// UpdateCookie leaves HasConnection true but makes this false.
        /// </summary>
        public static bool IsConnected(int DeviceID)
        {
            lock (SyncRoot)
            {
                return Connections.ContainsKey(DeviceID) && Connections[DeviceID]?.Count > 0;
            }
        }

        /// <summary>
        /// After this, HasConnection and IsConnected are false and GetBaseURL returns an empty
        /// string until new values are stored.
        /// </summary>
        public static void ResetData(int DeviceID)
        {
            lock (SyncRoot)
            {
            if (Connections.ContainsKey(DeviceID))
            {
                Connections.Remove(DeviceID);
            }

            if (BaseURLs.ContainsKey(DeviceID))
            {
                BaseURLs.Remove(DeviceID);
            }
            }
        }
    }
}
