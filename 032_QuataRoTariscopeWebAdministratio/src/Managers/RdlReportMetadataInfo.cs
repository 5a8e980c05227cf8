/*
 * Reads one RDL report file at construction and exposes its datasets and data-source connection
 * strings. The constructor loads the XML and maps the prefix "r" to the root's own namespace so
 * XPath can match default-namespaced elements. It then fills the dataset dictionary and the
 * connection-string dictionary, in that order. Each dataset's query, source name, parameters and
 * timeout-based priority go into a DataSetConfiguration, and errors inside a dataset or the
 * data-source loop are logged rather than thrown.
 */
namespace QuataRo.Tariscope.WebAdministration.Reporting.Managers
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Xml;

    using QuataRo.Tariscope.WebAdministration.Reporting.Models;

    internal class RdlReportMetadataInfo
    {
        /// <summary>
        /// Stays null when the report has no DataSets element, and in that case DataSets also
        /// returns null.
        /// </summary>
        private Dictionary<string, DataSetConfiguration> _dataSetDictionary;

        public IReadOnlyDictionary<string, DataSetConfiguration> DataSets
        {
            get { return _dataSetDictionary; }
        }

        public Dictionary<string, string> ConnectionStrings { get; private set; }

        public string GetPostgreeConnectionString
        {
            get
            {
                try
                {
                    // First throws when no key starts with NPGSQL_, and the catch turns that into
                    // an empty string; with several matches, the first in dictionary order wins.
                    var npgSql = ConnectionStrings.First(x => x.Key.StartsWith("NPGSQL_"));
                    return npgSql.Value;
                }
                catch
                {
                    return string.Empty;
                }
            }
        }

        public RdlReportMetadataInfo(string FileName)
        {
            var document = new XmlDocument();
            // With a null resolver, external resources referenced by the file are not fetched.
            document.XmlResolver = null;
            document.Load(FileName);
            var rootNode = document.DocumentElement;
            var nsmgr = new XmlNamespaceManager(document.NameTable);
            // XPath cannot match default-namespace elements without a prefix, so "r" is bound to
            // the root's namespace.
            nsmgr.AddNamespace("r", rootNode.NamespaceURI);
            nsmgr.AddNamespace("rd", "http://schemas.microsoft.com/SQLServer/reporting/reportdesigner");
            ExtractDataSetInfo(document, nsmgr);
            LoadConnectionStrings(document);
        }

        private void LoadConnectionStrings(XmlDocument document)
        {
            ConnectionStrings = new Dictionary<string, string>();
            try
            {
                // Uses name indexers rather than the namespace manager. A missing element makes
                // the loop throw, and so does a duplicate Name through Add; either way the loop
                // ends, and the entries added so far are kept.
                foreach (XmlNode item in document["Report"]["DataSources"])
                {
                    ConnectionStrings.Add(item.Attributes["Name"].Value, item["ConnectionProperties"]["ConnectString"].InnerText);
                }
            }
            catch (Exception ex)
            {
                Logger.Exception(ex);
            }
        }

        #region Helpers
        private void ExtractDataSetInfo(XmlDocument rdlDocument, XmlNamespaceManager nsmgr)
        {
            var resultList = new List<DataSetConfiguration>();
            XmlNode dataSetsNode = rdlDocument.SelectSingleNode("r:Report/r:DataSets", nsmgr);
            if (dataSetsNode == null) return;

            foreach (XmlNode dataSetNode in dataSetsNode.SelectNodes("r:DataSet", nsmgr))
            {
                try
                {
                    var setName = dataSetNode.Attributes.GetNamedItem("Name").InnerText;
                    XmlNode queryNode = dataSetNode.SelectSingleNode("r:Query", nsmgr);
                    // A missing Query or DataSourceName throws here, so the dataset is logged and
                    // left out.
                    var setSource = queryNode.SelectSingleNode("r:DataSourceName", nsmgr).InnerText;
                    XmlNode queryCommandNode = queryNode.SelectSingleNode("r:CommandText", nsmgr);
                    XmlNode paramsNode = queryNode.SelectSingleNode("r:QueryParameters", nsmgr);
                    var priority = GetPriority(nsmgr, queryNode);
                    var dataSetParams = GetDataSetParameters(nsmgr, paramsNode);

                    DataSetConfiguration conf = new DataSetConfiguration(setName, setSource, queryCommandNode.InnerText, priority, dataSetParams);
                    resultList.Add(conf);
                }
                catch (Exception ex)
                {
                    Logger.Exception(ex);
                }
            }

            // Duplicate Name values throw from ToDictionary outside the per-dataset catch, which
            // fails the constructor.
            _dataSetDictionary = resultList.ToDictionary(x => x.Name);
        }

        private IList<KeyValuePair<string, string>> GetDataSetParameters(XmlNamespaceManager nsmgr, XmlNode parametersNode)
        {
            // Returns null, not an empty list, when there is no QueryParameters element.
            if (parametersNode == null) return null;
            var list = new List<KeyValuePair<string, string>>();
            foreach (XmlNode paramNode in parametersNode.SelectNodes("r:QueryParameter", nsmgr))
            {
                string name = paramNode.Attributes.GetNamedItem("Name").InnerText;
                string value = paramNode.SelectSingleNode("r:Value", nsmgr).InnerText;
                var param = new KeyValuePair<string, string>(name, value);
                list.Add(param);
            }

            return list;
        }

        private int GetPriority(XmlNamespaceManager nsmgr, XmlNode queryNode)
        {
            try
            {
                // The Timeout text becomes the priority: "30" gives 30, while a missing element or
                // non-numeric text gives 0.
                int.TryParse(queryNode.SelectSingleNode("r:Timeout", nsmgr)?.InnerText ?? "0", out int result);
                return result;
            }
            catch
            {
                return 0;
            }
        }
        #endregion
    }
}
