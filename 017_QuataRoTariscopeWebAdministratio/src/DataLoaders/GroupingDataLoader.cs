/*
 * Builds one model-input record per abonent per calendar month for the grouping model from SQL
 * Server, and can write the records to CSV. Load() takes the abonent IDs that
 * CommonSQL.GetAbonentsIDs returns for the first day of Begin's month and passes them to
 * Load(list). Load(list) calls GetDataForAbonent for every abonent and month and appends each
 * result to the shared Data list. GetDataForAbonent combines charge and service totals from
 * CommonSQL with call rows from a stored procedure. SaveCSV writes whatever Data holds, so it only
 * has content after Load has run.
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
using System.Linq;
using static QuataRo.Tariscope.WebAdministration.Share.MSSQL;

namespace QuataRo.Tariscope.WebAdministration.AI.Engine.DataLoaders
{
    public class GroupingDataLoader : IDataLoader
    {
        public DateTime Begin { get; }
        public DateTime End { get; }
        public string ConnectionString { get; }
        /// <summary>
        /// Filled by Load and never cleared, so each Load call appends to the results of earlier
        /// calls.
        /// </summary>
        public List<IInputData> Data { get; }

        public GroupingDataLoader(DateTime Begin, DateTime End, string ConnectionString)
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
            // Both ends are moved to the first of their month so the loop compares month starts.
            // With Begin on the 15th of January and End on the 10th of March, the loop visits
            // January, February and March, each spanning the 1st at 00:00:00 to its last day at
            // 23:59:59.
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
                // The old file is removed before the empty check, so an empty Data leaves no file
                // behind.
                if (File.Exists(FilePath))
                {
                    File.Delete(FilePath);
                }

                if (Data.Count <= 0)
                {
                    return;
                }

                using StreamWriter sw = File.CreateText(FilePath);
                // The header comes from the first record only; every row is then written in Data
                // order.
                sw.WriteLine(Data[0].GetCSVHeader(Delimiter));
                foreach (IInputData line in Data)
                {
                    sw.WriteLine(line.GetCSVRow(Delimiter));
                }
            }
            catch (Exception e)
            {
                // Errors are logged, not rethrown, so a file written partway stays on disk.
                Logger.Exception(e);
            }
        }

        public IInputData GetDataForAbonent(int Id, DateTime Begin, DateTime End)
        {
            // A null result from either charge lookup becomes 0 rather than failing the record.
            GroupingInputData modelInput = new()
            {
                AbonentID = Id,
                MonthCharge_Single = CommonSQL.GetNonPeriodicServices(Id, Begin, End, ConnectionString)?.SingleSum ?? 0,
                MonthCharge_Full = CommonSQL.GetMonthCharge(Id, Begin, ConnectionString)?.MonthCharge ?? 0,
                PaymentForServices = CommonSQL.GetServices(Id, Begin, ConnectionString).Sum(x => x.ServiceCost),
            };

            // The recurring charge is the full charge minus one-off services; for example, 500
            // full and 120 single give 380.
            modelInput.MonthCharge = modelInput.MonthCharge_Full - modelInput.MonthCharge_Single;

            List<CallsGroupingResponse> calls = GetCalls(Id, Begin, End);
            foreach (CallsGroupingResponse call in calls)
            {
                modelInput.SetCalls(call);
            }

            return modelInput;
        }

        private List<CallsGroupingResponse> GetCalls(int AbonentID, DateTime Begin, DateTime End)
        {
            List<CallsGroupingResponse> result = new();
            // Any failure is logged and the rows read before it are returned, so a failing query
            // gives a record with partial or no call data.
            try
            {
                using SqlConnection conn = GetConnection(ConnectionString);
                using SqlCommand cmd = NewCommand(conn, "ab_mc_abonents_getcalls_bydirection", true);
                cmd.Parameters["@id"].Value = AbonentID;
                cmd.Parameters["@begin"].Value = Begin;
                cmd.Parameters["@end"].Value = End;
                using SqlDataReader dataReader = cmd.ExecuteReader();
                while (dataReader.Read())
                {
                    result.Add(new CallsGroupingResponse(dataReader));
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
