/*
 * Exports queue membership snapshots from the PBX into the queue statistics table, at most once
 * per UpdateDelta minutes. Each DoWork run opens a fresh connection. Once the time in LastUpdate
 * has passed, it inserts one row per member of every queue and moves LastUpdate forward.
 */
using Microsoft.Data.SqlClient;
using QuataRo.Tariscope.WebAdministration.TCX.Helpers;
using QuataRo.Tariscope.WebAdministration.TCX.Interfaces;
using System;
using System.Threading.Tasks;

namespace QuataRo.Tariscope.WebAdministration.TCX
{
    public class ExportCallQueuesBackgroundWorker : IBackgroundWorker, IDisposable
    {
        public TCXConnection? Connection { get; set; }

        public int DeviceID { get; set; }

        /// <summary>
        /// Starts far in the past so the first DoWork run always exports; after that it holds the
        /// next scheduled export time.
        /// </summary>
        private DateTime LastUpdate = new DateTime(1900, 1, 1);

        private int UpdateDelta;

        public ExportCallQueuesBackgroundWorker(int DeviceID, int UpdateDelta)
        {
            this.DeviceID = DeviceID;
            this.UpdateDelta = UpdateDelta;
        }

        public void Dispose()
        {
            Connection?.Dispose();
        }

        public Task<int> DoWork()
        {
            return Task.Factory.StartNew(() =>
            {
                Connection = TCXConnectionFactory.GetConnection(DeviceID);
                if (Connection == null)
                {
                    return 0;
                }

                // With UpdateDelta 15 and an export at 10:00, LastUpdate becomes 10:15, so a run
                // at 10:05 returns 0. The PBX connection is still opened on such runs.
                if (LastUpdate < DateTime.Now)
                {
                    int count = 0;
                    using (SqlConnection cn = QuataRo.Tariscope.WebAdministration.Settings.TariscopeSettings.Connection.GetConnection())
                    {
                        QueueInformation stats = QueueInformation.Instance(cn);

                        foreach (var q in Connection.GetQueuesList().list)
                        {
                            foreach (var member in Connection.GetQueueMembers(q.Id))
                            {
                                // Rows are stamped with the current time.
                                stats.Insert(member.Number._value, q.Number, DateTime.Now);
                                count++;
                            }
                        }
                    }

                    LastUpdate = DateTime.Now.AddMinutes(UpdateDelta);

                    return count;
                }

                return 0;
            });
        }

        /// <summary>
        /// The time shown is LastUpdate, which is the next scheduled export. A skipped run returns
        /// 0 and so logs nothing.
        /// </summary>
        public string GetLogInformation(int i)
        {
            if (i == 1)
            {
                return $"Export information for 1 operator. Next update in {LastUpdate}.";
            }
            else if (i > 1)
            {
                return $"Export information for {i} operators. Next update in {LastUpdate}.";
            }

            return "";
        }
    }
}
