/*
 * Builds one prediction-model input record per abonent per calendar month from SQL Server, and can
 * write the records to CSV. Load() takes the abonent IDs that CommonSQL.GetAbonentsIDs returns for
 * the first day of Begin's month. Load(list) visits each abonent and each month from Begin's month
 * through End's month, appending a record from GetDataForAbonent to the shared Data list. A record
 * merges the active-number count and charges, service rows fed to PredictionInputData.SetServices,
 * and call rows from a stored procedure fed to SetCalls. The private query helpers log errors and
 * return null or partial lists rather than throw.
 */
using Microsoft.Data.SqlClient;
using QuataRo.Tariscope.WebAdministration.AI.Engine.DataLoaders.Helpers;
using QuataRo.Tariscope.WebAdministration.AI.Engine.Extensions;
using QuataRo.Tariscope.WebAdministration.AI.Engine.Interfaces;
using QuataRo.Tariscope.WebAdministration.AI.Engine.Models.Input;
using QuataRo.Tariscope.WebAdministration.AI.Engine.Models.Responses;
using System;
using System.Collections.Generic;
using System.IO;
using static QuataRo.Tariscope.WebAdministration.Share.MSSQL;

namespace QuataRo.Tariscope.WebAdministration.AI.Engine.DataLoaders
{
    public class PredictionDataLoader : IDataLoader
    {
        public DateTime Begin { get; }
        public DateTime End { get; }
        public string ConnectionString { get; }
        /// <summary>
        /// Accumulates across Load calls; nothing in this class clears it.
        /// </summary>
        public List<IInputData> Data { get; }

        public PredictionDataLoader(DateTime Begin, DateTime End, string ConnectionString)
        {
            this.Begin = Begin;
            this.End = End;
            this.ConnectionString = ConnectionString;
            Data = new List<IInputData>();
        }

        public void Load()
        {
            List<int> idz = CommonSQL.GetAbonentsIDs(Begin.FirstDay(), ConnectionString);
            Load(idz);
        }

        public void Load(List<int> abonents)
        {
            // Normalizing End to its month start makes the loop include End's month whatever its
            // day. If End's month is earlier than Begin's, no records are produced.
            DateTime end = End.FirstDay();
            foreach (int abonent in abonents)
            {
                for (DateTime i = Begin.FirstDay(); i <= end; i = i.AddMonths(1))
                {
                    IInputData data = GetDataForAbonent(abonent, i, i.LastDay());
                    Data.Add(data);
                }
            }
        }

        public void SaveCSV(string FilePath, string Delimiter = ",")
        {
            try
            {
                // Deleting first means an empty Data leaves no file at all.
                if (File.Exists(FilePath))
                {
                    File.Delete(FilePath);
                }

                if (Data.Count <= 0)
                {
                    return;
                }

                using StreamWriter sw = File.CreateText(FilePath);
                // Header names come from the first record; rows follow in Data order, abonent by
                // abonent and month by month.
                sw.WriteLine(Data[0].GetCSVHeader(Delimiter));
                foreach (IInputData line in Data)
                {
                    sw.WriteLine(line.GetCSVRow(Delimiter));
                }
            }
            catch (Exception e)
            {
                // Failures are only logged, so a partly written file may remain.
                Logger.Exception(e);
            }
        }

        public IInputData GetDataForAbonent(int Id, DateTime Begin, DateTime End)
        {
            // ActiveNumbers is 0 when the procedure returns no row or fails, because
            // GetActiveNumbers returns null in both cases; missing charge results also become 0.
            PredictionInputData modelInput = new()
            {
                ActiveNumbers = GetActiveNumbers(Id, Begin)?.Numbers ?? 0,
                MonthCharge_Single = CommonSQL.GetNonPeriodicServices(Id, Begin, End, ConnectionString)?.SingleSum ?? 0,
                MonthCharge_Full = CommonSQL.GetMonthCharge(Id, Begin, ConnectionString)?.MonthCharge ?? 0,
                AbonentID = Id
            };

            // Recurring part of the charge; for example, full 500 and single 120 give 380.
            modelInput.MonthCharge = modelInput.MonthCharge_Full - modelInput.MonthCharge_Single;

            List<ServicesResponse> services = CommonSQL.GetServices(Id, Begin, ConnectionString);
            foreach (ServicesResponse service in services)
            {
                // SetServices assigns rather than adds, so with several rows of the same kind
                // (negative Period or not) the values of the last row remain.
                modelInput.SetServices(service);
            }

            List<CallsPredictionResponse> calls = GetCalls(Id, Begin, End);
            foreach (CallsPredictionResponse call in calls)
            {
                // Calls are bucketed by CallType; as with services, a later row of the same type
                // replaces an earlier one.
                modelInput.SetCalls(call);
            }

            return modelInput;
        }

        private List<CallsPredictionResponse> GetCalls(int AbonentID, DateTime Begin, DateTime End)
        {
            // If an error occurs, the rows read so far are returned after the error is logged.
            List<CallsPredictionResponse> result = new();
            try
            {
                using SqlConnection conn = GetConnection(ConnectionString);
                using SqlCommand cmd = NewCommand(conn, "ab_mc_abonents_getcalls", true);
                cmd.Parameters["@id"].Value = AbonentID;
                cmd.Parameters["@begin"].Value = Begin;
                cmd.Parameters["@end"].Value = End;
                using SqlDataReader dataReader = cmd.ExecuteReader();
                while (dataReader.Read())
                {
                    result.Add(new CallsPredictionResponse(dataReader));
                }
            }
            catch (Exception e)
            {
                Logger.Exception(e);
            }

            return result;
        }

        private ActiveNumbersResponse GetActiveNumbers(int AbonentID, DateTime Begin)
        {
            // Stays null when the query returns no rows or throws; the caller turns that into 0.
            ActiveNumbersResponse result = null;
            try
            {
                using SqlConnection conn = GetConnection(ConnectionString);
                using SqlCommand cmd = NewCommand(conn, "ab_mc_abonents_getactivedns", true);
                cmd.Parameters["@id"].Value = AbonentID;
                cmd.Parameters["@begin"].Value = Begin;
                using SqlDataReader dataReader = cmd.ExecuteReader();
                // Only the first returned row is used.
                if (dataReader.Read())
                {
                    result = new ActiveNumbersResponse(dataReader);
                }
            }
            catch (Exception e)
            {
                Logger.Exception(e);
            }

            return result;
        }
    }
}
