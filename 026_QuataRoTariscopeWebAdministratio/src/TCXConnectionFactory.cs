/*
 * Hands out a TCXConnection for a device only when the device's configuration enables active-call
 * monitoring, and returns null otherwise. Every connection it creates logs its request errors.
 * When the collector already holds a live connection for the device, the new instance is returned
 * without logging in; otherwise a login is tried. Failed attempts are counted per device, and once
 * the count passes the limit the device's collector data is reset. TestConnection checks address
 * and credentials with a throwaway connection and returns a message instead of throwing.
 */
using QuataRo.Shared.Extensions;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.Parser;
using QuataRo.Tariscope.WebAdministration.Settings;
using QuataRo.Tariscope.WebAdministration.TCX.Helpers;
using QuataRo.Tariscope.WebAdministration.TCX.Models;
using System;
using System.Collections.Generic;

namespace QuataRo.Tariscope.WebAdministration.TCX
{
   public static class TCXConnectionFactory
   {
      private const int COUNT_TO_RESET = 15;
      /// <summary>
      /// Failure counts keyed by device ID. The dictionary is shared by every caller and is locked
      /// when updated.
      /// </summary>
      private static Dictionary<int, int> ConnectionsToReset = new Dictionary<int, int>();

      public static TCXConnection GetConnection(int DeviceID)
      {
         bool Monitoring = false;
         using (var sql = TariscopeSettings.Connection.GetConnection())
         {
            try
            {
               // If the configuration cannot be read or parsed, Monitoring stays false and null is
               // returned.
               Monitoring = (new TCXConfiguration() as object).FromXml<TCXConfiguration>(
                  PBXs.Instance(sql).GetConfiguration(DeviceID)).MonitorActiveCalls;
            }
            catch { }
         }

         if (!Monitoring)
            return null;

         var connection = new TCXConnection(DeviceID);
         connection.RequestError += ConnectionRequestError;

         bool HasConnections = ConnectionCollector.HasConnection(DeviceID);
         bool Connected = ConnectionCollector.IsConnected(DeviceID);

         if (HasConnections && Connected)
            return connection;

         // No login is tried while the collector holds a disconnected entry. The only way forward
         // is the counter reaching the limit and calling ResetData.
         if (HasConnections && !Connected)
         {
            IncrementConnectionsToReset(DeviceID);
            return null;
         }

         // Login is attempted only when the collector has no connection entry for the device.
         if (connection.Login())
            return connection;

         IncrementConnectionsToReset(DeviceID);

         return null;
      }

      private static void IncrementConnectionsToReset(int DeviceID)
      {
         lock (ConnectionsToReset)
         {
         if (ConnectionsToReset.ContainsKey(DeviceID))
            ConnectionsToReset[DeviceID] = ConnectionsToReset[DeviceID] + 1;
         else
            ConnectionsToReset.Add(DeviceID, 1);

         // Counts 1 to 15 do nothing. The 16th failure exceeds the limit, so the count is set back
         // to 1 and the data is reset. After that, resets happen at the 31st, 46th and later
         // failures.
         if (ConnectionsToReset[DeviceID] > COUNT_TO_RESET)
         {
            ConnectionsToReset[DeviceID] = 1;
            ConnectionCollector.ResetData(DeviceID);
         }
         }
      }

      public static TestConnectionResultModel TestConnection(string BaseURL, int Port, string Login, string Password)
      {
         string Message = string.Empty;
         try
         {
            // -1 is used as the device ID, and TestConnection supplies the URL, so no stored
            // device state is used. The resulting cookie is not stored either.
            using (TCXConnection connection = new TCXConnection(-1))
            {
               // Keeps the last error message raised during the login attempt.
               connection.RequestError += (s, e) => Message = e.Message;
               var result = connection.TestConnection(new CredentialsModel
               {
                  Username = Login,
                  Password = Password
               }, $"{BaseURL}:{Port}");

               // Success is judged only by whether the login response set cookies.
               if (result.Cookie.Count > 0)
               {
                  return new TestConnectionResultModel() { Success = true };
               }

               return new TestConnectionResultModel()
               {
                  Success = false,
                  Message = string.IsNullOrWhiteSpace(Message) ? result.Data : Message
               };
            }
         }
         catch (Exception e)
         {
            return new TestConnectionResultModel() { Success = false, Message = e.Message };
         }
      }



      private static void ConnectionRequestError(object sender, TCXConnectionEventArgs e)
      {
         // Newlines are replaced so each error becomes a single log line.
         Logger.Status($"Can not connect to the 3CX API ({e.APIPart}). Status code: {e.StatusCode}. Message: {e.Message.Replace('\n', ' ')}.");
      }

   }
}
