using Microsoft.Data.SqlClient;
using Microsoft.Reporting.NETCore;
using Npgsql;
using QuataRo.Tariscope.WebAdministration.Reporting.Managers;
using QuataRo.Tariscope.WebAdministration.Reporting.Models;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace QuataRo.Tariscope.WebAdministration.Reporting.Engines
{
    /// <summary>
    /// Builds one queued report: reads the RDL file, hands it the run data's variables as report
    /// parameters, fills its data sets (SQL Server, or PostgreSQL for "NPGSQL_" data sources),
    /// renders it in the requested format and writes the file to the run data's save path.
    /// </summary>
    public class ReportEngine
    {
        private const string POSTGREE_DATA_SOURCE_PREFIX = "NPGSQL_";

        /// <summary>
        /// True when the file was written; every error is logged and gives false.
        /// </summary>
        public bool Start(ConstantManager ConstantManager, ReportRunData RunData, string ConnectionString)
        {
            SqlConnection sqlConnection = null;
            NpgsqlConnection npgConnection = null;
            try
            {
                var metadata = new RdlReportMetadataInfo(RunData.ReportFilePath);
                var report = new LocalReport { ReportPath = RunData.ReportFilePath };

                // Only the variables the report declares are passed; a value naming a constant
                // (e.g. CurrentMonthBeginDate) is replaced by the constant's current value.
                var declared = report.GetParameters();
                var parameters = new List<ReportParameter>();
                foreach (var variable in RunData.GetVariables.Where(x => declared[x.Key] != null))
                {
                    var constant = ConstantManager.GetValue(variable.Value);
                    parameters.Add(new ReportParameter(declared[variable.Key].Name, string.IsNullOrEmpty(constant) ? variable.Value : constant));
                }
                report.SetParameters(parameters);

                var reportParams = report.GetParameters();
                var dataService = new ReportDataService();

                if (metadata.DataSets != null)
                {
                    foreach (var dataSet in metadata.DataSets.Values.OrderBy(x => x.Priority))
                    {
                        System.Data.DataTable table;
                        if (dataSet.DataSourceName.StartsWith(POSTGREE_DATA_SOURCE_PREFIX))
                        {
                            if (npgConnection == null)
                            {
                                npgConnection = new NpgsqlConnection(metadata.GetPostgreeConnectionString);
                                npgConnection.Open();
                            }
                            table = dataService.GetPostgreeData(metadata, dataSet.Name, reportParams, npgConnection);
                        }
                        else
                        {
                            if (sqlConnection == null)
                            {
                                sqlConnection = new SqlConnection(ConnectionString);
                                sqlConnection.Open();
                            }
                            table = dataService.GetTariscopeData(metadata, dataSet.Name, reportParams, sqlConnection);
                        }
                        report.DataSources.Add(new ReportDataSource(dataSet.Name, table));
                    }
                }

                var content = report.Render(RunData.GetOutputFileFormat, RunData.GetDeviceInfo);

                Directory.CreateDirectory(RunData.OutputFolder);
                File.WriteAllBytes(RunData.GetSavePath, content);

                return true;
            }
            catch (Exception ex)
            {
                Logger.Error("Report build error: " + RunData?.ReportFilePath);
                Logger.Exception(ex);
                return false;
            }
            finally
            {
                sqlConnection?.Dispose();
                npgConnection?.Dispose();
            }
        }
    }
}
