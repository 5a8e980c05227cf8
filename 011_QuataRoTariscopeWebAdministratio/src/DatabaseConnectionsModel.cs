/*
 * Holds one database connection row for display, with every column kept as text, including the
 * process id, CPU, IO, memory and times. Numeric columns must be parsed before any arithmetic or
 * numeric sort, because a text sort puts "100" before "20".
 */
namespace QuataRo.Tariscope.WebAdministration.Models
{
    public class DatabaseConnectionsModel
    {
        public string ProcessID { get; set; }
        public string User { get; set; }
        public string Database { get; set; }
        public string Status { get; set; }
        public string Transactions { get; set; }
        public string Command { get; set; }
        public string Application { get; set; }
        public string WaitTime { get; set; }
        public string CPU { get; set; }
        public string IO { get; set; }
        public string MemoryUsage { get; set; }
        public string LoginTime { get; set; }
        public string LastBatch { get; set; }
        public string Host { get; set; }
        public string NetLib { get; set; }
        public string NetAddress { get; set; }
    }
}
