/*
 * Runs the MySQL storage against a live database, with the connection string taken from
 * FLOWCOLLECTOR_MYSQL or a local default. One test points the storage at a database that does not
 * exist and expects Connect to throw. The other creates a randomly named table and pushes one
 * IPFIX FlowRecord through Connect, AppendRecords, WriteBuffer and Close. It then reads the row
 * back over a plain connection and drops the table in finally.
 */
using System;
using System.Collections.Generic;
using System.Data;
using MySql.Data.MySqlClient;
using QuataRo.FlowCollector.Protocols;
using QuataRo.FlowCollector.Storage;
using Xunit;

namespace FlowCollector.Tests
{
    /// <summary>
    /// Needs the MariaDB database flowcollector_test with user flowcollector/flowcollector on
    /// 127.0.0.1, or the connection string in FLOWCOLLECTOR_MYSQL.
    /// </summary>
    public class MySqlStorageTests
    {
        private static readonly string ConnectionString = Environment.GetEnvironmentVariable("FLOWCOLLECTOR_MYSQL")
            ?? "Server=127.0.0.1;Database=flowcollector_test;Uid=flowcollector;Pwd=flowcollector;SslMode=Disabled";

        [Fact]
        public void ConnectToAMissingDatabaseThrows()
        {
            // Same server and credentials with only the database name changed, so the only
            // difference from a working setup is the database that does not exist.
            var storage = StorageFactory.GetStorage(new StorageProperties
            {
                Type = StorageType.MySql,
                ConnectionString = new MySqlConnectionStringBuilder(ConnectionString) { Database = "flowcollector_missing" }.ConnectionString,
                CommandText = "SELECT 1"
            });

            Assert.ThrowsAny<Exception>(() => storage.Connect());
        }

        [Fact]
        public void RecordsAreInsertedWithTheStorageCommand()
        {
            // Eight hex characters of a GUID keep concurrent runs from sharing a table.
            string table = "flows_" + Guid.NewGuid().ToString("N").Substring(0, 8);
            using (var cn = new MySqlConnection(ConnectionString))
            {
                cn.Open();
                new MySqlCommand("CREATE TABLE " + table + " (src INT UNSIGNED, dst INT UNSIGNED, octets BIGINT UNSIGNED, name VARCHAR(40), seen DATETIME)", cn).ExecuteNonQuery();
            }
            try
            {
                // The command text has five placeholders and Fields has five numbers, in the same
                // order.
                var storage = StorageFactory.GetStorage(new StorageProperties
                {
                    Type = StorageType.MySql,
                    ConnectionString = ConnectionString,
                    CommandText = "INSERT INTO " + table + " VALUES ($IPV4_SRC_ADDR, $IPV4_DST_ADDR, $IN_BYTES, $IF_NAME, $RecordCollected)",
                    Fields = new List<int> { 8, 12, 1, 82, 65000 }
                });
                storage.Connect();
                Assert.Equal(ConnectionState.Open, storage.State);

                var record = new FlowRecord(FlowVersionEnum.IPFIX);
                record.Fields[TemplateType.IPV4_SRC_ADDR] = new byte[] { 10, 0, 0, 1 };
                record.Fields[TemplateType.IPV4_DST_ADDR] = new byte[] { 192, 168, 1, 2 };
                // Big-endian 00 00 00 01 00 00 00 00 is 2^32 = 4294967296, a value above 32 bits
                // that the BIGINT UNSIGNED column must keep.
                record.Fields[TemplateType.IN_BYTES] = new byte[] { 0, 0, 0, 1, 0, 0, 0, 0 };
                // The apostrophe must reach the column unchanged through the insert command.
                record.Fields[TemplateType.IF_NAME] = System.Text.Encoding.ASCII.GetBytes("it's");
                storage.AppendRecords(new[] { record });
                // WriteBuffer comes before Close so the appended record is written while the
                // connection is still open.
                storage.WriteBuffer();
                storage.Close();

                using (var cn = new MySqlConnection(ConnectionString))
                {
                    cn.Open();
                    using (var rd = new MySqlCommand("SELECT src, dst, octets, name, seen FROM " + table, cn).ExecuteReader())
                    {
                        Assert.True(rd.Read());
                        // Addresses are stored as unsigned 32-bit numbers and compared with the
                        // value StringToIPV4 gives.
                        Assert.Equal(AddressHelpers.StringToIPV4("10.0.0.1"), Convert.ToUInt32(rd[0]));
                        Assert.Equal(AddressHelpers.StringToIPV4("192.168.1.2"), Convert.ToUInt32(rd[1]));
                        Assert.Equal(4294967296UL, Convert.ToUInt64(rd[2]));
                        Assert.Equal(record.GetFieldString(TemplateType.IF_NAME), rd.GetString(3));
                        // A window of one second either side of RecordDate allows for the column
                        // storing whole seconds.
                        Assert.InRange(rd.GetDateTime(4), record.RecordDate.AddSeconds(-1), record.RecordDate.AddSeconds(1));
                        Assert.False(rd.Read());
                    }
                }
            }
            finally
            {
                // Drops the table on a fresh connection whether or not the assertions passed.
                using (var cn = new MySqlConnection(ConnectionString))
                {
                    cn.Open();
                    new MySqlCommand("DROP TABLE " + table, cn).ExecuteNonQuery();
                }
            }
        }
    }
}
