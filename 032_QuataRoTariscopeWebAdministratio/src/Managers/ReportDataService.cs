/*
 * Loads rows for a named report dataset into a DataTable, from either SQL Server or PostgreSQL.
 * The SQL Server path returns a table already stored on the dataset configuration if there is one.
 * Otherwise it builds a command, binds parameters mapped from "=Parameters!Name.Value"
 * expressions, reads the results and stores the table back for later calls. The PostgreSQL path
 * writes parameter values directly into the query text on every call and keeps no cache.
 */
using Microsoft.Data.SqlClient;
using Microsoft.Reporting.NETCore;
using Npgsql;
using QuataRo.Tariscope.WebAdministration.Reporting.Models;
using System;
using System.Data;
using System.Globalization;
using System.Text.RegularExpressions;

namespace QuataRo.Tariscope.WebAdministration.Reporting.Managers
{
    internal class ReportDataService
    {

        public DataTable GetTariscopeData(RdlReportMetadataInfo reportMetadata, string dataSetName, ReportParameterInfoCollection reportParams, SqlConnection cn)
        {
            var dataSetInfo = reportMetadata.DataSets[dataSetName];

            // Once a table is stored, later calls return it unchanged even when reportParams
            // differ.
            if (dataSetInfo.DataTable != null)
            {
                return dataSetInfo.DataTable;
            }

            using (var cmd = new SqlCommand(dataSetInfo.Query, cn))
            {
                // Zero removes the command timeout, so long report queries wait until they finish.
                cmd.CommandTimeout = 0;

                AddSqlCommandParameters(dataSetInfo, reportParams, cmd);

                dataSetInfo.DataTable = GetCommandResults(cmd);

                return dataSetInfo.DataTable;
            }
        }

        public DataTable GetPostgreeData(RdlReportMetadataInfo reportMetadata, string dataSetName, ReportParameterInfoCollection reportParams, NpgsqlConnection cn)
        {
            DataTable dt = new DataTable();
            var query = reportMetadata.DataSets[dataSetName].Query;

            foreach (var param in reportParams)
            {
                // Only the first value of each parameter is used; parameters with no values leave
                // their token in the query.
                if (param.Values.Count > 0)
                {
                    string bindToToken = "@" + param.Name;
                    string value = param.Values[0];
                    if (value != null)
                    {
                        value = FormatQueryValue(param, value);
                    }
                    else
                    {
                        value = "NULL";
                    }
                    // The (?!\w) lookahead stops @Year from matching inside @YearEnd, and the
                    // evaluator inserts the value literally, so a "$" in it is not read as a
                    // substitution pattern.
                    query = Regex.Replace(query, Regex.Escape(bindToToken) + @"(?!\w)", m => value);
                }
            }

            using (var adapterDataStampe = new NpgsqlDataAdapter(query, cn))
            {
                adapterDataStampe.Fill(dt);
            }
            return dt;
        }

        /// <summary>
        /// Numbers are re-parsed and re-printed with the invariant culture ("R" keeps doubles
        /// round-trippable), and booleans become lowercase literals. Invalid input throws
        /// FormatException. Other types, dates included, only have their apostrophes doubled
        /// (O'Brien becomes O''Brien), so the quotes around the token must come from the query
        /// text.
        /// </summary>
        private static string FormatQueryValue(ReportParameterInfo param, string value)
        {
            switch (param.DataType)
            {
                case ParameterDataType.Integer:
                    return long.Parse(value, NumberStyles.Integer, CultureInfo.InvariantCulture).ToString(CultureInfo.InvariantCulture);
                case ParameterDataType.Float:
                    return double.Parse(value, NumberStyles.Float, CultureInfo.InvariantCulture).ToString("R", CultureInfo.InvariantCulture);
                case ParameterDataType.Boolean:
                    return bool.Parse(value) ? "true" : "false";
                default:
                    return value.Replace("'", "''");
            }
        }

        private void AddSqlCommandParameters(DataSetConfiguration dataSetInfo, ReportParameterInfoCollection reportParams, SqlCommand cmd)
        {
            if (dataSetInfo.QueryParameters != null)
            {
                foreach (var item in dataSetInfo.QueryParameters)
                {
                    var queryParameterExpression = item.Value;
                    // Example: "=Parameters!From.Value" is 22 characters; removing the
                    // 12-character prefix and the 6-character suffix leaves length 4, so
                    // Substring(12, 4) yields "From".
                    if (!queryParameterExpression.StartsWith("=Parameters!") || !queryParameterExpression.EndsWith(".Value"))
                    {
                        throw new Exception("Can't parse query parameter expression: " + queryParameterExpression);
                    }

                    int valueParamNameLength = queryParameterExpression.Length - ("=Parameters!".Length + ".Value".Length);
                    string valueParamName = queryParameterExpression.Substring("=Parameters!".Length, valueParamNameLength);
                    // If the report parameter is missing, has no values or fails to convert, that
                    // query parameter is left unbound and the loop moves on.
                    try
                    {
                        var valueParam = reportParams[valueParamName].Values[0];
                        switch (reportParams[valueParamName].DataType)
                        {
                            case ParameterDataType.DateTime:
                                cmd.Parameters.AddWithValue(item.Key, Convert.ToDateTime(valueParam));
                                break;
                            case ParameterDataType.Float:
                                cmd.Parameters.AddWithValue(item.Key, Convert.ToDouble(valueParam, CultureInfo.InvariantCulture));
                                break;
                            case ParameterDataType.Boolean:
                                cmd.Parameters.AddWithValue(item.Key, Convert.ToBoolean(valueParam));
                                break;
                            default:
                                cmd.Parameters.AddWithValue(item.Key, valueParam);
                                break;
                        }

                    }
                    catch {
                    }
                }
            }
        }

        private DataTable GetCommandResults(SqlCommand cmd)
        {
            // Load reads the whole result set before the reader is disposed.
            using (var sdr = cmd.ExecuteReader())
            {
                var dt = new DataTable();
                dt.Load(sdr);
                return dt;
            }
        }
    }
}
