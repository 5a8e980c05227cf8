/*
 * Reads the latest calls for one PBX device from the database and reorders them in memory by a
 * column picked through the inherited SortColumnName and IsAsc settings. Load turns up to 50 rows
 * from the viCalls view, newest ID first, into ObserverCallInfoModel items. GetLastCall reads only
 * the date of the newest row in Calls for that device. Sort then takes such a list and returns it
 * reordered. Each database method opens its own connection and disposes of it, the command and the
 * reader when it returns.
 */
using Microsoft.Data.SqlClient;
using QuataRo.Tariscope.WebAdministration.Models;
using QuataRo.Tariscope.WebAdministration.Settings;
using System;
using System.Collections.Generic;
using System.Linq;
using QuataRo.Tariscope.DAL;

namespace QuataRo.Tariscope.WebAdministration.Managers
{
    public class ObserversLastCallsManager : CookieBase<ObserverCallInfoModel>
    {
        /// <summary>
        /// String.Format fills {0} with the device ID; TOP 50 with ORDER BY ID DESC keeps the 50
        /// highest IDs, so with IDs 1 to 120 the rows run from 120 down to 71.
        /// </summary>
        private const string LOAD_LAST_CALLS_CMD = "SELECT TOP 50 ID, CallDateTime,NumberA,NumberB,FromAbonent,ToAbonent,FromTelephone,ToTelephone,CallSeconds,Cost,Originator,Terminator FROM dbo.viCalls WHERE PBXID={0} ORDER BY ID DESC";
        /// <summary>
        /// Same device filter, but only the CallDateTime of the highest-ID row is read.
        /// </summary>
        private const string LOAD_LAST_CALL_DATE_CMD = "SELECT TOP 1 CallDateTime FROM Calls WHERE PBXID={0} ORDER BY ID DESC";
        public ObserversLastCallsManager() : base("ObserversLastCalls")
        {
        }

        public List<ObserverCallInfoModel> Load(int DeviceID)
        {
            List<ObserverCallInfoModel> items = new List<ObserverCallInfoModel>();
            // A zero or negative ID gives an empty list without opening a connection.
            if (DeviceID <= 0) return items;

            using SqlConnection connection = TariscopeSettings.Connection.GetConnection();
            using SqlCommand command = new CallItems(connection).GetCommand(String.Format(LOAD_LAST_CALLS_CMD, DeviceID));
            using SqlDataReader reader = command.ExecuteReader();

            while (reader.Read()) items.Add(new ObserverCallInfoModel(reader));

            return items;
        }


        /// <summary>
        /// Returns the date of the first row read; an ID that is not a positive integer, an empty
        /// result, or any exception (a NULL date makes GetDateTime throw) ends at the fixed
        /// fallback date below.
        /// </summary>
        public DateTime GetLastCall(string DeviceID)
        {
            try
            {
                // Parsing only decides whether the query runs: "abc" or "0" skip straight to the
                // fallback.
                if (Int32.TryParse(DeviceID, out int DevID) && DevID > 0)
                {
                    using SqlConnection connection = TariscopeSettings.Connection.GetConnection();
                    using SqlCommand command = new CallItems(connection).GetCommand(String.Format(LOAD_LAST_CALL_DATE_CMD, DeviceID));
                    using SqlDataReader reader = command.ExecuteReader();

                    while (reader.Read())return reader.GetDateTime(0);
                }
            }
            catch
            {}

            // Callers get this fixed date rather than null when no call date could be read.
            return new DateTime(1900, 1, 1);
        }

        public override void InitColumns()
        {
            // Sets an empty column map, so this manager defines no column entries of its own.
            Columns = new Dictionary<string, bool>();
        }

        public override List<ObserverCallInfoModel> Sort(List<ObserverCallInfoModel> list)
        {
            // IsAsc false gives descending order and true gives ascending; each branch builds a
            // new list with LINQ's stable sort, so rows with equal keys keep their incoming order.
            switch (SortColumnName)
            {
                case "ID":
                    if (!IsAsc) return list.OrderByDescending(item => item.ID).ToList();
                    else return list.OrderBy(item => item.ID).ToList();
                case "CallDateTime":
                    if (!IsAsc) return list.OrderByDescending(item => item.CallDateTime).ToList();
                    else return list.OrderBy(item => item.CallDateTime).ToList();
                case "NumberA":
                    if (!IsAsc) return list.OrderByDescending(item => item.NumberA).ToList();
                    else return list.OrderBy(item => item.NumberA).ToList();
                case "NumberB":
                    if (!IsAsc) return list.OrderByDescending(item => item.NumberB).ToList();
                    else return list.OrderBy(item => item.NumberB).ToList();
                case "CallDuration":
                    if (!IsAsc) return list.OrderByDescending(item => item.CallDuration).ToList();
                    else return list.OrderBy(item => item.CallDuration).ToList();
                case "Cost":
                    if (!IsAsc) return list.OrderByDescending(item => item.Cost).ToList();
                    else return list.OrderBy(item => item.Cost).ToList();
                case "FromAbonent":
                    if (!IsAsc) return list.OrderByDescending(item => item.FromAbonent).ToList();
                    else return list.OrderBy(item => item.FromAbonent).ToList();
                case "ToAbonent":
                    if (!IsAsc) return list.OrderByDescending(item => item.ToAbonent).ToList();
                    else return list.OrderBy(item => item.ToAbonent).ToList();
                case "FromTelephone":
                    if (!IsAsc) return list.OrderByDescending(item => item.FromTelephone).ToList();
                    else return list.OrderBy(item => item.FromTelephone).ToList();
                case "ToTelephone":
                    if (!IsAsc) return list.OrderByDescending(item => item.ToTelephone).ToList();
                    else return list.OrderBy(item => item.ToTelephone).ToList();
                case "Originator":
                    if (!IsAsc) return list.OrderByDescending(item => item.Originator).ToList();
                    else return list.OrderBy(item => item.Originator).ToList();
                case "Terminator":
                    if (!IsAsc) return list.OrderByDescending(item => item.Terminator).ToList();
                    else return list.OrderBy(item => item.Terminator).ToList();
                // A null or unknown column name matches no case and returns the same list instance
                // unsorted.
                default: return list;
            }

        }
    }
}
