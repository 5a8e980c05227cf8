/*
 * Drops active calls that break the configured limits and can also sync caller extensions into the
 * abonent database. Each DoWork run executes on a background task. It opens a fresh PBX
 * connection, keeps it in Connection, converts every active call with GetTelephonyConnections, and
 * tests each call against the rules in a fixed order, counting the drops. The task's result feeds
 * GetLogInformation, and Dispose releases the last connection opened by DoWork.
 */
using Microsoft.Data.SqlClient;
using QuataRo.Tariscope.Common;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.Parser;
using QuataRo.Tariscope.WebAdministration.TCX.Interfaces;
using System;
using System.Collections.Generic;
using System.Threading.Tasks;

namespace QuataRo.Tariscope.WebAdministration.TCX
{
    public class CallRejectBackgroundWorker : IBackgroundWorker, IDisposable
    {
        public TCXConnection? Connection { get; set; }

        public int DeviceID { get; set; }
        private TCXConfiguration configuration;

        public CallRejectBackgroundWorker(int DeviceID, TCXConfiguration Configuration)
        {
            this.DeviceID = DeviceID;
            this.configuration = Configuration;
        }

        public Task<int> DoWork()
        {
            return Task.Factory.StartNew<int>(() =>
            {
                Connection = TCXConnectionFactory.GetConnection(DeviceID);
                if (Connection == null)
                {
                    return 0;
                }
                List<TelephonyConnection> calls = Connection.GetActiveCalls().list.GetTelephonyConnections(this.DeviceID);
                int rejected = 0;

                using (SqlConnection cn = QuataRo.Tariscope.WebAdministration.Settings.TariscopeSettings.Connection.GetConnection())
                {
                    // The importer exists only when a sync option is on, which is exactly when the
                    // importer! calls below are reached. SetIDs runs first so that new abonents
                    // get the PBX's node and department.
                    ExtensionsImporter importer = (this.configuration.SyncAbonentData || this.configuration.AutoCreateAbonents3CX) ? new ExtensionsImporter(DeviceID, Connection) : null;
                    importer?.SetIDs(cn);

                    foreach (TelephonyConnection item in calls)
                    {
                        // A non-numeric identifier leaves id at 0.
                        int.TryParse(item.CallIdentifier, out int id);
                        // These rules form an else-if chain, so at most one of these four drops
                        // applies to a call. The balance rule drops when the configured Balance
                        // exceeds the negated EndDebt: with EndDebt 20 and Balance 0, 0 > -20
                        // holds and the call is dropped.
                        if (configuration.DropBalanceLessThen && (item.FromAbonentID > 0) && (configuration.Balance > -Accounts.Instance(cn).GetAccountSummary(item.FromAbonentID, DateTime.Now).EndDebt))
                        {
                            Connection.DropCall(id);
                            rejected++;
                        }
                        else if (configuration.DropCostMoreThen && item.Cost >= configuration.Cost)
                        {
                            Connection.DropCall(id);
                            rejected++;
                        }
                        else if (configuration.DropDurationMoreThen && item.Duration >= configuration.Duration)
                        {
                            Connection.DropCall(id);
                            rejected++;
                        }
                        else if (configuration.DropNoAccessCode && !item.NumberB.StartsWith(configuration.AccessCodes))
                        {
                            // NumberB must start with the whole AccessCodes string, taken as a
                            // single prefix.
                            Connection.DropCall(id);
                            rejected++;
                        }
                        else
                        {
                            // Direction prefixes are tested after the access code when that rule
                            // is on: AccessCodes "9" and Directions "8,00" block numbers starting
                            // with "98" or "900". A call dropped here still goes through the
                            // abonent sync below.
                            if (configuration.DropDirections)
                            {
                                string codes = configuration.DropNoAccessCode ? configuration.AccessCodes : string.Empty;
                                foreach (string direction in configuration.Directions.Split(','))
                                {
                                    if (item.NumberB.StartsWith(codes + direction))
                                    {
                                        Connection.DropCall(id);
                                        rejected++;
                                        break;
                                    }
                                }
                            }
                            // The extension is looked up by the caller's number, NumberA.
                            var ext = (this.configuration.SyncAbonentData || this.configuration.AutoCreateAbonents3CX) ? Connection.GetExtension(item.NumberA) : null;

                            if (this.configuration.SyncAbonentData)
                            {
                                importer!.TryUpdateAbonent(cn, ext);
                            }
                            if (this.configuration.AutoCreateAbonents3CX)
                            {
                                importer!.TryAddAbonent(cn, ext);
                            }
                        }
                    }
                }

                return rejected;
            });
        }

        /// <summary>
        /// Zero or negative counts give an empty string, so a run that dropped nothing produces no
        /// log text.
        /// </summary>
        public string GetLogInformation(int i)
        {
            if (i == 1)
            {
                return "Rejected 1 call.";
            }
            else if (i > 1)
            {
                return $"Rejected {i} calls.";
            }

            return "";
        }

        public void Dispose()
        {
            Connection?.Dispose();
            configuration = null;
        }
    }
}
