/*
 * Pairs a connection string with the server kind and data source kind it targets.
 */
using QuataRo.Fraud.Models.Enums;

namespace QuataRo.Fraud.Models
{

    public class ConnectionSettings
    {
        public string ConnectionString { get; set; }
        public ServerType Server { get; set; }
        public SourceType Source { get; set; }
    }
}
