using QuataRo.Tariscope.WebAdministration.Settings;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace QuataRo.Tariscope.WebAdministration.Tests
{
    /// <summary>
    /// The SQL Server stand-in for the tests of the collection, with the server's connection
    /// pointed at it.
    /// </summary>
    public sealed class ServerStandIn : SqlServerStandIn
    {
        public ServerStandIn()
        {
            TariscopeSettings.Connection.ConnectionString = ConnectionString;
        }
    }

    [CollectionDefinition("SqlServer")]
    public class SqlServerCollection : ICollectionFixture<ServerStandIn> { }
}
