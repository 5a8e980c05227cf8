/*
 * Checks the insert text that the storage applet generates and the SQL that the create-table
 * dialog builds. Storage creates a StorageEdit and sets its private _allFields to the four items
 * from Fields and _selectedFields to the given types. Changing the storage type, table name,
 * separator or bulk box on its private controls, reached through Field, then rebuilds
 * txInsertCommand. The create-table tests call the dialog's non-public methods by reflection, and
 * one of them creates a real MySQL table and drops it in finally.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using CollectorMC.Applets;
using FlowCollector.Applets;
using MySql.Data.MySqlClient;
using QuataRo.FlowCollector.Protocols;
using Xunit;

namespace QuataRo.FlowCollector.Management.Tests
{
    /// <summary>The storage applet builds the insert command and the table the collector writes to.</summary>
    public class StorageTests
    {
        /// <summary>
        /// Reads a non-public instance field and casts it; a wrong name fails with a null reference
        /// and a wrong type with an invalid cast.
        /// </summary>
        private static T Field<T>(object o, string name)
        {
            return (T)o.GetType().GetField(name, BindingFlags.Instance | BindingFlags.NonPublic).GetValue(o);
        }

        private static List<AggregateTemplateItem> Fields()
        {
            // Each item pairs a flow field with a target column and a type name; IN_BYTES is not
            // among them, which the text-file test relies on.
            return new List<AggregateTemplateItem>
            {
                new AggregateTemplateItem(TemplateType.IPV4_SRC_ADDR) { TargetColumn = "IPV4_SRC_ADDR", TargetColumnType = "uint32" },
                new AggregateTemplateItem(TemplateType.L4_DST_PORT) { TargetColumn = "L4_DST_PORT", TargetColumnType = "uint16" },
                new AggregateTemplateItem(TemplateType.IPV6_SRC_ADDR) { TargetColumn = "IPV6_SRC_ADDR", TargetColumnType = "ipv6" },
                new AggregateTemplateItem(TemplateType.EXPORTER_IP_V4_ADDRESS) { TargetColumn = "EXPORTER_IP_V4_ADDRESS", TargetColumnType = "binary" },
            };
        }

        private static StorageEdit Storage(params TemplateType[] selected)
        {
            var edit = new StorageEdit();
            typeof(StorageEdit).GetField("_allFields", BindingFlags.Instance | BindingFlags.NonPublic).SetValue(edit, Fields());
            typeof(StorageEdit).GetField("_selectedFields", BindingFlags.Instance | BindingFlags.NonPublic).SetValue(edit, selected.ToList());
            return edit;
        }

        [Fact]
        public void InsertCommand_ForSqlServer_ListsTheSelectedColumns()
        {
            using (StorageEdit edit = Storage(TemplateType.IPV4_SRC_ADDR, TemplateType.L4_DST_PORT))
            {
                // The combo index is set to the StorageType value, so the combo's items must
                // follow the enum's order.
                Field<ComboBox>(edit, "cbStorageType").SelectedIndex = (int)StorageType.MsSql;
                Field<TextBox>(edit, "txMsSqlTableName").Text = "Flows";
                // Columns and placeholders follow the selected order and use each item's
                // TargetColumn.
                Assert.Equal("INSERT INTO Flows (IPV4_SRC_ADDR, L4_DST_PORT) VALUES ($IPV4_SRC_ADDR, $L4_DST_PORT)", Field<TextBox>(edit, "txInsertCommand").Text);

                Field<CheckBox>(edit, "chkBulkInsert").Checked = true;
                // With bulk insert ticked, the command text becomes just bulk.
                Assert.Equal("bulk", Field<TextBox>(edit, "txInsertCommand").Text);
            }
        }

        [Fact]
        public void InsertCommand_ForATextFile_JoinsTheValuesWithTheSeparator()
        {
            using (StorageEdit edit = Storage(TemplateType.L4_DST_PORT, TemplateType.IPV4_SRC_ADDR, TemplateType.IN_BYTES))
            {
                Field<ComboBox>(edit, "cbStorageType").SelectedIndex = (int)StorageType.TextFile;
                // The separator goes between the placeholders in the selected order, so
                // L4_DST_PORT comes first.
                Field<TextBox>(edit, "txTxtFileSeparator").Text = ";";
                // A selected field the field list does not know (IN_BYTES) is left out.
                Assert.Equal("$L4_DST_PORT;$IPV4_SRC_ADDR", Field<TextBox>(edit, "txInsertCommand").Text);
            }
        }

        [Fact]
        public void CreateTable_MapsFlowTypesToColumnTypes()
        {
            MethodInfo columns = typeof(frmCreateTableDlg).GetMethod("GetCreateTableInsertCommand", BindingFlags.Static | BindingFlags.NonPublic);
            // A static method maps uint32 to bigint and uint16 to int, each a wider signed type
            // that holds the full unsigned range (4294967295 does not fit int). It maps ipv6 to
            // varbinary(16) and binary to varbinary(255), and joins the items with a comma and a
            // space.
            string sql = (string)columns.Invoke(null, new object[] { Fields() });
            Assert.Equal("IPV4_SRC_ADDR bigint, L4_DST_PORT int, IPV6_SRC_ADDR varbinary(16), EXPORTER_IP_V4_ADDRESS varbinary(255)", sql);
        }

        [Fact]
        public void CreateTable_IdentityColumnEndsWithACommaForEachServer()
        {
            using (var dlg = new frmCreateTableDlg("", StorageType.MsSql, new List<TemplateType>(), Fields()))
            {
                MethodInfo identity = typeof(frmCreateTableDlg).GetMethod("GetIdentityCommand", BindingFlags.Instance | BindingFlags.NonPublic);
                // With 0 no identity column is written; the non-empty results for SQL Server and
                // MySQL each end with a comma so the field columns can follow.
                Assert.Equal("", identity.Invoke(dlg, new object[] { StorageType.MsSql, 0 }));
                Assert.Equal("[ID] [bigint] IDENTITY(1,1) NOT NULL,", identity.Invoke(dlg, new object[] { StorageType.MsSql, 1 }));
                Assert.Equal("ID BIGINT UNSIGNED NOT NULL AUTO_INCREMENT UNIQUE,", identity.Invoke(dlg, new object[] { StorageType.MySql, 2 }));
            }
        }

        [Fact]
        public void CreateTable_OnMySql_ByteColumnsHoldValuesUpTo255()
        {
            // Needs the MariaDB database flowcollector_test with user flowcollector/flowcollector on 127.0.0.1.
            const string cnString = "Server=127.0.0.1;Database=flowcollector_test;Uid=flowcollector;Pwd=flowcollector;SslMode=Disabled";
            string table = "flows_" + Guid.NewGuid().ToString("N").Substring(0, 8);
            var fields = new List<AggregateTemplateItem>
            {
                new AggregateTemplateItem(TemplateType.PROTOCOL) { TargetColumn = "PROTOCOL", TargetColumnType = "byte" },
                new AggregateTemplateItem(TemplateType.SRC_TOS) { TargetColumn = "SRC_TOS", TargetColumnType = "byte" },
            };
            using (var cn = new MySqlConnection(cnString))
            {
                cn.Open();
                // The dialog receives the connection string, server type, selected types and
                // items, and creates TargetTable itself through its private CreateTable, which
                // must return true.
                using (var dlg = new frmCreateTableDlg(cnString, StorageType.MySql, new List<TemplateType> { TemplateType.PROTOCOL, TemplateType.SRC_TOS }, fields))
                {
                    dlg.TargetTable = table;
                    Assert.True((bool)typeof(frmCreateTableDlg).GetMethod("CreateTable", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(dlg, null));
                }
                try
                {
                    // Protocol 132 (SCTP) and a TOS of 184 (expedited forwarding) are above 127.
                    new MySqlCommand("INSERT INTO " + table + " (PROTOCOL, SRC_TOS) VALUES (132, 184)", cn).ExecuteNonQuery();
                    using (var rd = new MySqlCommand("SELECT PROTOCOL, SRC_TOS FROM " + table, cn).ExecuteReader())
                    {
                        Assert.True(rd.Read());
                        // Reading back 132 and 184 unchanged, both above 127, the top of a signed
                        // byte, shows that the byte columns hold values up to 255.
                        Assert.Equal(132, Convert.ToInt32(rd[0]));
                        Assert.Equal(184, Convert.ToInt32(rd[1]));
                    }
                }
                finally
                {
                    new MySqlCommand("DROP TABLE " + table, cn).ExecuteNonQuery();
                }
            }
        }

        [Fact]
        public void InsertCommand_TickingBulk_MarksThePageUnsaved()
        {
            using (StorageEdit edit = Storage(TemplateType.IPV4_SRC_ADDR))
            {
                Field<ComboBox>(edit, "cbStorageType").SelectedIndex = (int)StorageType.MsSql;
                // Choosing the storage type may itself mark the page dirty, so the flag is reset
                // first; after that, only ticking bulk insert can set it.
                typeof(StorageEdit).GetField("_isDirty", BindingFlags.Instance | BindingFlags.NonPublic).SetValue(edit, false);
                Field<CheckBox>(edit, "chkBulkInsert").Checked = true;
                Assert.True(Field<bool>(edit, "_isDirty"));
            }
        }

        [Fact]
        public void FieldItem_NamesTheProtocolsThatCarryIt()
        {
            // Version names every protocol that carries the field, and RecordCollected is listed
            // for all three.
            Assert.Equal("NetFlow v5/NetFlow v9/IpFix", new AggregateTemplateItem(TemplateType.IPV4_SRC_ADDR).Version);
            Assert.Equal("NetFlow v5/NetFlow v9/IpFix", new AggregateTemplateItem(TemplateType.RecordCollected).Version);
            Assert.Equal("NetFlow v9/IpFix", new AggregateTemplateItem(TemplateType.IPV6_SRC_ADDR).Version);
            // Equality ignores DisplayName, so two PROTOCOL items with different display names are
            // equal.
            Assert.Equal(new AggregateTemplateItem(TemplateType.PROTOCOL) { DisplayName = "a" }, new AggregateTemplateItem(TemplateType.PROTOCOL) { DisplayName = "b" });
        }

    }
}
