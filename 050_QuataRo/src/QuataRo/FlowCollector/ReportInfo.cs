/*
 * The caller runs Initialize once to read the report file, then GetData for each data set, then
 * Cleanup. Initialize indexes data sources by name with their connection strings, and data sets by
 * name with their data source name, command text and query parameters. GetData opens one
 * SqlConnection per data source on first use and keeps it open for later data sets of that source.
 * Cleanup disposes those connections.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using System.Xml.Linq;
using Microsoft.Reporting.WinForms;

namespace QuataRo.FlowCollector
{
    /// <summary>
    /// Reads the data sources and data sets that an RDL/RDLC report file declares, and fills a
    /// data set by running its query on SQL Server. The query parameters take the values of the
    /// report parameters their expressions name ("=Parameters!From.Value"); any other expression
    /// is passed as its text.
    /// </summary>
    internal class ReportInfo
    {
        private readonly string rdlPath;
        /// <summary>
        /// Names are compared ignoring case, and a repeated name replaces the earlier entry.
        /// </summary>
        private readonly Dictionary<string, DataSourceInfo> dataSources = new Dictionary<string, DataSourceInfo>(StringComparer.OrdinalIgnoreCase);
        private readonly Dictionary<string, DataSetInfo> dataSets = new Dictionary<string, DataSetInfo>(StringComparer.OrdinalIgnoreCase);

        public ReportInfo(string rdlPath)
        {
            this.rdlPath = rdlPath;
        }

        public void Initialize()
        {
            XElement root = XDocument.Load(rdlPath).Root;
            foreach (XElement ds in Elements(root, "DataSource"))
            {
                // A data source without a ConnectString element is kept with an empty connection
                // string.
                string cs = Elements(ds, "ConnectString").Select(e => e.Value).FirstOrDefault() ?? string.Empty;
                dataSources[(string)ds.Attribute("Name") ?? string.Empty] = new DataSourceInfo(cs);
            }
            foreach (XElement set in Elements(root, "DataSet"))
            {
                XElement query = Elements(set, "Query").FirstOrDefault();
                // A data set without a Query element is left out, so GetData returns null for it.
                if (query == null)
                    continue;
                DataSetInfo info = new DataSetInfo(Child(query, "DataSourceName"), Child(query, "CommandText"));
                info.queryParameters = Elements(query, "QueryParameter")
                    .Select(p => new QueryParameterInfo((string)p.Attribute("Name"), Child(p, "Value")))
                    .ToList();
                dataSets[(string)set.Attribute("Name") ?? string.Empty] = info;
            }
        }

        /// <summary>
        /// The rows of the named data set, or null when the report declares no such data set.
        /// connectString, when given, is used instead of the report's own connection string.
        /// </summary>
        public DataTable GetData(string dataSetName, ReportParameterInfoCollection reportParams, string connectString)
        {
            DataSetInfo set;
            if (!dataSets.TryGetValue(dataSetName, out set))
                return null;
            DataSourceInfo source;
            // A data source the report does not declare is added with an empty connection string,
            // and SqlConnection cannot open with that, so connectString must then be given.
            if (!dataSources.TryGetValue(set.dataSourceName ?? string.Empty, out source))
                dataSources[set.dataSourceName ?? string.Empty] = source = new DataSourceInfo(string.Empty);
            // The connection string is chosen only when the connection is first opened; a later
            // call with another connectString reuses the connection already open.
            if (source.connection == null)
            {
                source.connection = new SqlConnection(string.IsNullOrEmpty(connectString) ? source.connectString : connectString);
                source.connection.Open();
            }
            using (SqlCommand cmd = new SqlCommand(set.query, source.connection))
            {
                foreach (QueryParameterInfo p in set.queryParameters)
                    cmd.Parameters.AddWithValue(p.parameterName, Evaluate(p.valueExpression, reportParams));
                DataTable table = new DataTable(dataSetName);
                using (SqlDataAdapter adapter = new SqlDataAdapter(cmd))
                    adapter.Fill(table);
                // The last filled table is also kept on the data set's info.
                set.dataTable = table;
                return table;
            }
        }

        /// <summary>Closes the connections opened for the data sets.</summary>
        public void Cleanup()
        {
            foreach (DataSourceInfo source in dataSources.Values)
            {
                if (source.connection != null)
                {
                    source.connection.Dispose();
                    source.connection = null;
                }
            }
        }

        /// <summary>
        /// For "=Parameters!From.Value" the name is the text between the 12-character prefix and
        /// the 6-character suffix: 22 - 12 - 6 = 4 characters, "From". Both tests and the parameter
        /// lookup ignore case. The result is the parameter's first value, or DBNull when the
        /// parameter is unknown or has no values. Any other expression is returned trimmed, as a
        /// string.
        /// </summary>
        internal static object Evaluate(string expression, ReportParameterInfoCollection reportParams)
        {
            const string prefix = "=Parameters!";
            const string suffix = ".Value";
            string text = (expression ?? string.Empty).Trim();
            if (text.StartsWith(prefix, StringComparison.OrdinalIgnoreCase) && text.EndsWith(suffix, StringComparison.OrdinalIgnoreCase))
            {
                string name = text.Substring(prefix.Length, text.Length - prefix.Length - suffix.Length);
                ReportParameterInfo info = reportParams == null ? null : reportParams.FirstOrDefault(p => string.Equals(p.Name, name, StringComparison.OrdinalIgnoreCase));
                return info == null || info.Values.Count == 0 ? (object)DBNull.Value : info.Values[0];
            }
            return text;
        }

        private static IEnumerable<XElement> Elements(XElement parent, string localName)
        {
            // Matches by local name at any depth, so elements are found in whatever XML namespace
            // the report uses and however deeply they are nested.
            return parent.Descendants().Where(e => e.Name.LocalName == localName);
        }

        private static string Child(XElement parent, string localName)
        {
            // Only direct children are searched, and a missing child gives null.
            return parent.Elements().Where(e => e.Name.LocalName == localName).Select(e => e.Value).FirstOrDefault();
        }
    }
}
