using System.Collections.Generic;
using System.Data;

namespace QuataRo.Tariscope.WebAdministration.Reporting.Models
{
    /// <summary>
    /// Configurazione del DataSet
    /// </summary>

    public class DataSetConfiguration
    {
        #region Public constructors

        /// <summary>
        /// Costute l'oggetto e imposta le property
        /// </summary>
        /// <param name="name"></param>
        /// <param name="dataSourceName"></param>
        /// <param name="commandText"></param>
        /// <param name="priority"></param>
        /// <param name="queryParameters"></param>
        public DataSetConfiguration(string name, string dataSourceName, string commandText, int priority, IList<KeyValuePair<string, string>> queryParameters)
        {
            // The constructor sets every property except DataTable, which stays null until a
            // caller fills it with the query results.
            Name = name;
            DataSourceName = dataSourceName;
            Query = commandText;
            // The list reference is kept as passed, not copied.
            QueryParameters = queryParameters;
            // Priority is only stored here. Any ordering among datasets is up to the code that
            // reads it.
            Priority = priority;
        }

        #endregion

        #region Public properties

        /// <summary>
        /// Nome DataSet
        /// </summary>
        public string Name { get; }

        /// <summary>
        /// Nome del DataSource di riferimento
        /// </summary>
        public string DataSourceName { get; }

        /// <summary>
        /// Query eseguita per riempire di dati la tabella
        /// </summary>
        public string Query { get; }

        /// <summary>
        /// Priorità del DataSet
        /// </summary>
        public int Priority { get; }

        /// <summary>
        /// DataTable dei dati
        /// </summary>
        public DataTable DataTable { get; set; }

        /// <summary>
        /// Lista dei parametri di input necessari alla query
        /// </summary>
        public IList<KeyValuePair<string, string>> QueryParameters { get; set; }

        #endregion
    }
}
