/*
 * Background job for one device that corrects the records of transferred calls using the call log
 * of the phone system. Each run gets a connection from the factory, and a null connection stops
 * the run with 0. For each of today's transferred calls it builds the bundle of call legs and
 * fetches today's log for the bundle's number A. It then matches each leg to a log row by number A
 * and number B and writes back the log's start time, duration and a ring time worked out from
 * neighbouring legs. Every updated leg is re-tariffed. LastCallID carries state between runs, and
 * the run returns the number of legs updated.
 */
using Microsoft.Data.SqlClient;
using Newtonsoft.Json;
using QuataRo.Shared.Extensions;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Settings;
using QuataRo.Tariscope.WebAdministration.TCX.Helpers;
using QuataRo.Tariscope.WebAdministration.TCX.Interfaces;
using QuataRo.Tariscope.WebAdministration.TCX.Models;
using QuataRo.Tariscope.WebAdministration.TCX.Models.TCX;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;

namespace QuataRo.Tariscope.WebAdministration.TCX
{
   public class TransferCorrectingBackgroundWorker : IBackgroundWorker, IDisposable
   {
      public TCXConnection Connection { get; set; }
      public int DeviceID { get; set; }
      
      private TariscopeCallsManager tariscopeCallsManager;

      /// <summary>
      /// A tolerance in seconds. Log rows earlier than the bundle's start minus RingDelta are
      /// ignored; for example, a start of 10:00:30 with RingDelta 30 keeps rows from 10:00:00 on.
      /// </summary>
      private readonly int RingDelta;
      /// <summary>
      /// Passed to TariscopeCallsManager at the start of each run and advanced at its end.
      /// </summary>
      private long LastCallID;

      public TransferCorrectingBackgroundWorker(int DeviceID, int RingDelta)
      {
         this.DeviceID = DeviceID;
         this.RingDelta = RingDelta;
      }

      public Task<int> DoWork()
      {
         return Task.Factory.StartNew(() =>
         {
            Connection = TCXConnectionFactory.GetConnection(DeviceID);
            if (Connection == null)
               return 0;

            int UpdatedCalls = 0;

            tariscopeCallsManager = new TariscopeCallsManager(DeviceID, LastCallID);
            var NextLastCallID = tariscopeCallsManager.GetLastID();
            var TransferedCalls = tariscopeCallsManager.GetTransferedCallsToday();
            using (SqlConnection sql = TariscopeSettings.Connection.GetConnection())
            {
               CallItems callItems = new CallItems(sql);
               foreach (var Transfer in TransferedCalls)
               {
                  var tariscopeCallsBundle = tariscopeCallsManager.GetBundle(Transfer);

                  if (string.IsNullOrWhiteSpace(tariscopeCallsBundle.NumberA))
                     continue;

                  // Sorting by CallTime means the lookup below takes the earliest matching row.
                  var xeroTCXFormatedCalls = Connection.GetCallsLog(tariscopeCallsBundle.NumberA).CallLogRows.Where(i =>
                  i.CallTime >= tariscopeCallsBundle.StartDate.AddSeconds(-RingDelta)).OrderBy(i => i.CallTime).ToList();

                  DateTime? NextActualCall = null;
                  foreach (var call in tariscopeCallsBundle.Calls)
                  {
                     // Removing each matched row further down makes sure every log row is used
                     // only once. Two legs with the same numbers therefore map to successive rows.
                     var actualCall = xeroTCXFormatedCalls.FirstOrDefault(x => x.NumberA == call.NumberA && x.NumberB == call.NumberB);
                     if (actualCall == null)
                        continue;

                     // If Duration cannot be parsed, the duration stays zero, and the next leg's
                     // ring time is then measured from this leg's CallTime.
                     TimeSpan.TryParse(actualCall.Duration, out var actualCallDuration);
                     int RingTime = 0;
                     // For the first matched leg, the ring time is the gap between the recorded
                     // start and the log's CallTime. For each later leg, it is the gap from the
                     // previous matched leg's end. For example, if the previous leg started at
                     // 10:00:00 and lasted 00:01:20, it ended at 10:01:20; a next row at 10:01:35
                     // gives 15 seconds. Math.Abs turns an overlap into a positive gap.
                     if (NextActualCall != null)
                     {
                        RingTime = Math.Abs((int)(actualCall.CallTime - (DateTime)NextActualCall).TotalSeconds);
                     }
                     else
                     {
                        RingTime = Math.Abs((int)(call.StartTime - actualCall.CallTime).TotalSeconds);
                     }

                     NextActualCall = actualCall.CallTime.AddSeconds(actualCallDuration.TotalSeconds);

                     // The duration is truncated to whole seconds.
                     tariscopeCallsManager.UpdateCall(call.ID, actualCall.CallTime, (int)actualCallDuration.TotalSeconds, RingTime);
                     ++UpdatedCalls;
                     xeroTCXFormatedCalls.Remove(actualCall);

                     // Re-tariffing runs after the update, so the cost uses the corrected
                     // duration.
                     callItems.TariffByID(call.ID);

                     Logger.Status($"Recalculate the cost of call (id: {call.ID}).");
                  }
               }
            }
            // Read before the transfer query so calls added during this run are seen by the next run.
            LastCallID = NextLastCallID;
            return UpdatedCalls;
         });
      }

      /// <summary>
      /// Builds the log text for a run. It uses singular and plural wording, and returns an empty
      /// string for zero or fewer updated calls.
      /// </summary>
      public string GetLogInformation(int i)
      {
         if (i == 1)
            return $"Update 1 transfer call.";
         else if (i > 1)
            return $"Update {i} transfer calls.";
         else return "";
      }

      public void Dispose()
      {
         // Disposes only the connection from the latest run, which removes its event handlers.
         Connection?.Dispose();
      }
   }
}
