/*
 * Builds and runs a CREATE TABLE statement on SQL Server or MySQL for a chosen subset of aggregate
 * template fields. The constructor filters the fields into CurrentFields, which feeds both the
 * list view and the SQL text. The Load handler picks the first primary key option and allows the
 * extra reporting structures only for SQL Server. On OK, CreateTable checks whether the table
 * exists, offers a twice-confirmed drop, then joins an optional ID column with the mapped column
 * list and runs it through the provider-specific method. Success shows a message and closes with
 * OK; any failure leaves the dialog open.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Text;
using System.Windows.Forms;
using MySql.Data.MySqlClient;
using System.Data.SqlClient;
using System.Resources;
using System.Reflection;
using FlowCollector.Applets;
using QuataRo.FlowCollector.Protocols;
using QuataRo.FlowCollector.Configuration;
using System.IO;

namespace CollectorMC.Applets
{
    public partial class frmCreateTableDlg : Form
    {
        /// <summary>
        /// Chooses both the SQL dialect and the ADO.NET provider; set once in the constructor and
        /// read by every create, check and drop path.
        /// </summary>
        StorageType TargetServerType;
        /// <summary>
        /// The setter also writes the text box. CreateTable assigns the typed name here just before
        /// building the CREATE statement, so after a successful OK this holds the created table's
        /// name.
        /// </summary>
        public string TargetTable { get { return _TargetTable; } set { _TargetTable = value; txTableName.Text = value; } }
        string ConnectionString = "";
        string _TargetTable;
        /// <summary>
        /// The fields shown in the list view and turned into columns; the list view's item count
        /// equals this list's count.
        /// </summary>
        List<AggregateTemplateItem> CurrentFields;

        /// <summary>
        /// InitializeComponent must run before InitListView, because the aspect getters are
        /// attached to column objects created there.
        /// </summary>
        public frmCreateTableDlg(string ConnectionString, StorageType StorageType, List<TemplateType> items, List<AggregateTemplateItem> AllItems)
        {
            InitializeComponent();
            this.ConnectionString = ConnectionString;
            TargetServerType = StorageType;
            InitListView(items, AllItems);
        }
        #region events page load
        void InitListView(List<TemplateType> SelectedItems, List<AggregateTemplateItem> AllItems)
        {
            ResourceManager res_man = new ResourceManager("CollectorMC.Applets", System.Reflection.Assembly.GetExecutingAssembly());
            olvcField.AspectGetter = delegate (object x) { return ((AggregateTemplateItem)x).FlowField; };
            // NotSet replaces an empty TargetColumn only in the display; the stored value is
            // unchanged.
            olvcColumnName.AspectGetter = delegate (object x) { return (((AggregateTemplateItem)x).TargetColumn == "") ? QuataRo.FlowCollector.Applets.NotSet : ((AggregateTemplateItem)x).TargetColumn; };

            CurrentFields = new List<AggregateTemplateItem>();
            // Order follows AllItems, not SelectedItems, and every AllItems entry whose FlowField
            // is selected is kept, so two entries with the same FlowField both become columns.
            foreach (var item in AllItems)
                if (SelectedItems.Contains(item.FlowField))
                    CurrentFields.Add(item);
            olvTableColumns.SetObjects(CurrentFields);
            olvTableColumns.Refresh();
        }
        private void DialogAccept_Click(object sender, EventArgs e)
        {
            Cursor.Current = Cursors.WaitCursor;
            if (CreateTable()) //create table for store report-data
            {
                MessageBox.Show(string.Format(QuataRo.FlowCollector.Applets.TableCreated, TargetTable), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                DialogResult = System.Windows.Forms.DialogResult.OK;
                Close();
                return;

            }

            // Resetting to None keeps the form open so the user can correct the input after the
            // errors reported by CreateTable or the create methods.
            DialogResult = System.Windows.Forms.DialogResult.None;
        }

        private bool CreateTable()
        {
            var text = txTableName.Text;
            if (!string.IsNullOrEmpty(text))
            {
                // Declining either prompt, or a failed drop, does not stop the flow: the CREATE
                // below still runs and its failure is reported by the create method.
                if (IsTableExists(text, TargetServerType, ConnectionString))
                    if (MessageBox.Show(this, QuataRo.FlowCollector.Applets.TableExistsDeleteQuestion, Application.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
                        if (MessageBox.Show(this, QuataRo.FlowCollector.Applets.DeleteTableConfirmation, Application.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Warning) == DialogResult.Yes)
                            if (!DropStorageTable(text, TargetServerType, ConnectionString))
                                SetError(txTableName, QuataRo.FlowCollector.Applets.TableAlreadyExists);

                // Zero items means none of AllItems matched the selection, so there is nothing to
                // create.
                if (olvTableColumns.Items.Count > 0)
                {
                    TargetTable = text;
                    // Example: table T on SQL Server, key option 1, fields A (byte) and B (string)
                    // gives "CREATE TABLE T ([ID] [bigint] IDENTITY(1,1) NOT NULL, A tinyint, B
                    // varchar(255) )". The ID clause carries its own trailing comma, and the
                    // closing " )" lets the MySQL replace catch a tinyint in the last column.
                    var cmdText = string.Format("CREATE TABLE {0} ({2} {1} )", TargetTable, GetCreateTableInsertCommand(CurrentFields), GetIdentityCommand(TargetServerType, cmbPrimaryKey.SelectedIndex));
                    switch (TargetServerType)
                    {
                        case StorageType.MsSql:
                            return CreateMsSqlTable(cmdText);
                        case StorageType.MySql:
                            // MySQL tinyint is signed, so byte columns are declared unsigned to hold 0-255.
                            return CreateMySqlTable(cmdText.Replace(" tinyint,", " tinyint unsigned,").Replace(" tinyint )", " tinyint unsigned )"));
                        default:
                            // An unknown storage type throws instead of returning false.
                            throw new Exception(string.Format("Unsupported storage"));

                    }
                }
                else
                    SetError(txTableName, QuataRo.FlowCollector.Applets.ChooseAtLeast1Column);

            }
            else
                SetError(txTableName, QuataRo.FlowCollector.Applets.ChooseTable);

            return false;
        }

        /// <summary>
        /// p is the primary key combo index. 0 and out-of-range values add no ID column; 1 adds a
        /// bigint identity and 2 a GUID defaulting to NEWID() on SQL Server, while MySQL gets the
        /// same auto-increment bigint for both. Each non-empty clause ends with a comma because it
        /// precedes the column list.
        /// </summary>
        private string GetIdentityCommand(StorageType TargetServerType, int p)
        {
            switch (p)
            {
                case 0:
                    return string.Empty;

                case 1:
                    return TargetServerType == StorageType.MsSql ? "[ID] [bigint] IDENTITY(1,1) NOT NULL," : "ID BIGINT UNSIGNED NOT NULL AUTO_INCREMENT UNIQUE,";
                case 2:
                    return TargetServerType == StorageType.MsSql ? "[ID] [uniqueidentifier] NOT NULL DEFAULT NEWID()," : "ID BIGINT UNSIGNED NOT NULL AUTO_INCREMENT UNIQUE,";

                default:
                    return string.Empty;
            }
        }

        /// <summary>
        /// The reporting structures run on the same open connection before true is returned, so an
        /// exception they throw lands in the catches below and yields false although the table was
        /// already created.
        /// </summary>
        private bool CreateMsSqlTable(string cmdText)
        {
            try
            {
                using (var cn = new SqlConnection(ConnectionString))
                {
                    cn.Open();
                    var cmd = new SqlCommand(cmdText, cn);
                    cmd.ExecuteNonQuery();
                    if (chkCreateReportingStruct.Checked)
                        CreateSpecialStructures(cn);
                    return true;
                }
            }
            catch (SqlException ex)
            {
                // Number 2714 gets the TableAlreadyExists wording as an information box; every
                // other SQL error uses the CannotCreateTable error box.
                if (ex.Number == 2714)
                {
                    MessageBox.Show(string.Format(QuataRo.FlowCollector.Applets.TableAlreadyExists, ex.Message), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information);
                }
                else
                {
                    MessageBox.Show(string.Format(QuataRo.FlowCollector.Applets.CannotCreateTable, ex.Message), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(string.Format(QuataRo.FlowCollector.Applets.CannotCreateTable, ex.Message), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
            return false;
        }

        /// <summary>
        /// Builds view column fragments for the address columns, then runs script.sql batch by
        /// batch after substituting placeholders. Example: a column IPV4_SRC_ADDR yields
        /// "dbo.IPAddressToString (IPV4_SRC_ADDR) as Str_IPV4_SRC_ADDR,"; ipv6-typed columns use
        /// dbo.IPV6AddressToString instead. Each fragment, like the protocol and application field
        /// strings, ends with a comma.
        /// </summary>
        private void CreateSpecialStructures(SqlConnection cn)
        {
            if (TargetServerType == StorageType.MsSql)
            {
                var cmdTxt = string.Empty;
                var table = txTableName.Text;

                var viewFields = new StringBuilder();
                var protocolFields = "IPProtocols.Description AS ProtocolDescription,";
                // The %DATATABLE% inside the join text is resolved later, because the table name
                // is substituted after the joins are inserted.
                var protocolJoin = @"LEFT JOIN dbo.IPProtocols ON [%DATATABLE%].PROTOCOL=IPProtocols.ID";
                var applicationfields = "IPApplications.Description as ApplicationName,";
                var applicationJoin = "LEFT JOIN dbo.IPApplications ON\r\n\t\t\t[%DATATABLE%].L4_DST_PORT BETWEEN\r\n\t\t\tIPApplications.PortFrom AND IPApplications.PortTo\r\n\t\t\tAND Protocol=ProtocolID";


                foreach (var item in CurrentFields)
                {
                    if (item.TargetColumnType == "ipv6")
                    {
                        viewFields.Append(string.Format("dbo.IPV6AddressToString ({0}) as Str_{0},", item.TargetColumn));
                    }
                    else if (item.TargetColumn == "IPV4_DST_ADDR" ||
                        item.TargetColumn == "IPV4_SRC_ADDR"
                        || item.TargetColumn == "IPV4_NEXT_HOP"
                        || item.TargetColumn == "ExporterIPv4Address")
                    {
                        viewFields.Append(string.Format("dbo.IPAddressToString ({0}) as Str_{0},", item.TargetColumn));
                    }
                }

                // GO is a client-side batch separator that SqlCommand cannot execute, so lines are
                // collected until a line that trims to GO (any case) and then sent as one batch.
                // Lines after the last GO are never executed.
                foreach (var item in File.ReadAllLines(Path.Combine(Application.StartupPath, "script.sql")))
                {
                    var itmline = item;
                    // The trimmed copy is used only for the GO test; the raw line is what gets
                    // appended.
                    if (item.StartsWith('\n'.ToString()))
                        itmline = item.TrimStart('\n');

                    if (string.Compare(itmline.Trim(), "GO", true) == 0)
                    {
                        cmdTxt = cmdTxt.Replace("%PROTOCOLJOIN%", protocolJoin);
                        cmdTxt = cmdTxt.Replace("%APPLICATIONJOIN%", applicationJoin);
                        cmdTxt = cmdTxt.Replace("%VIEWFIELDS%", viewFields.ToString());
                        cmdTxt = cmdTxt.Replace("%PROTOCOLFIELDS%", protocolFields);
                        cmdTxt = cmdTxt.Replace("%APPLICATIONFIELDS%", applicationfields);
                        // Must stay last: the join strings inserted above contain %DATATABLE%
                        // themselves.
                        cmdTxt = cmdTxt.Replace("%DATATABLE%", table);

                        var cmd = new SqlCommand(cmdTxt, cn);
                        // Each batch may take up to 300 seconds; a batch that throws is passed
                        // over and the next one still runs.
                        cmd.CommandTimeout = 300;
                        try
                        {
                            cmd.ExecuteNonQuery();
                        }
                        catch
                        {
                        }
                        // Clears the buffer so the next batch starts empty.
                        cmdTxt = "";
                    }


                    else
                        cmdTxt += item + "\r\n";


                }
            }

            
        }

        /// <summary>
        /// MySQL gets only the table; no reporting structures are created here. Any exception is
        /// shown to the user and turned into false.
        /// </summary>
        private bool CreateMySqlTable(string cmdText)
        {
            try
            {
                using (var cn = new MySqlConnection(ConnectionString))
                {
                    cn.Open();
                    var cmd = new MySqlCommand(cmdText, cn);
                    cmd.ExecuteNonQuery();
                }
                return true;
            }
            catch (Exception ex)
            {
                MessageBox.Show(string.Format(QuataRo.FlowCollector.Applets.CannotCreateTable, ex.Message), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
            return false;
        }

        /// <summary>
        /// MiddleRight with a padding of -20 puts the icon inside the right edge of the control
        /// rather than beside it.
        /// </summary>
        private void SetError(Control ctrl, string Message)
        {
            errorProvider.SetError(ctrl, Message);
            errorProvider.SetIconAlignment(ctrl, ErrorIconAlignment.MiddleRight);
            errorProvider.SetIconPadding(ctrl, -20);
        }

        #endregion

        #region Events

        /// <summary>
        /// Probes for the table with a COUNT query; if that succeeds the user is asked twice before
        /// DROP TABLE. A SqlException, as when the table is missing, shows the CreateTablePossible
        /// message instead.
        /// </summary>
        private void CheckAndRemoveMSSqlTable(string tableName)
        {
            ResourceManager res_man = new ResourceManager("CollectorMC.Applets", System.Reflection.Assembly.GetExecutingAssembly());
            try
            {
                using (var cn = new SqlConnection(ConnectionString))
                {
                    cn.Open();
                    var cmd = new SqlCommand(string.Format("SELECT COUNT(*) FROM {0}", tableName), cn);
                    cmd.ExecuteNonQuery();
                    if (MessageBox.Show(this, QuataRo.FlowCollector.Applets.TableExistsDeleteQuestion, Application.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
                        if (MessageBox.Show(this, QuataRo.FlowCollector.Applets.DeleteTableConfirmation, Application.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Warning) == DialogResult.Yes)
                            new SqlCommand(string.Format("DROP TABLE {0}", tableName), cn).ExecuteNonQuery();
                }

            }
            catch (SqlException)
            {
                MessageBox.Show(this, QuataRo.FlowCollector.Applets.CreateTablePossible, Application.ProductName);
            }
            catch (Exception)
            { }
        }
        private void CheckAndRemoveMySqlTable(string tableName)
        {
        }


        #endregion events page load

        /// <summary>
        /// Maps each field's type name case-insensitively to a column type and joins "name type"
        /// pairs with ", ". Example: fields X uint32 and Y mac give "X bigint, Y varchar(12)".
        /// uint32 needs bigint because a signed 32-bit int cannot hold values above 2147483647.
        /// Unknown names fall to varbinary(255), so the initial varchar(25) is always overwritten.
        /// </summary>
        private static string GetCreateTableInsertCommand(List<AggregateTemplateItem> Items)
        {
            var CreateTableInsertCommand = new List<string>();

            foreach (var item in Items)
            {
                var columnname = item.TargetColumn;
                var columntype = "varchar(25)";
                switch (item.TargetColumnType.ToLower())
                {

                    case "byte":
                        columntype = "tinyint";
                        break;
                    case "uint16":
                        columntype = "int";
                        break;
                    case "uint32":
                        columntype = "bigint";
                        break;
                    case "uint64":
                        columntype = "bigint";
                        break;
                    case "string":
                        columntype = "varchar(255)";
                        break;
                    case "datetime":
                        columntype = "datetime";
                        break;
                    case "unixtime":
                        columntype = "datetime";
                        break;
                    case "mac":
                        columntype = "varchar(12)";
                        break;
                    case "ipv6":
                        columntype = "varbinary(16)";
                        break;
                    default:
                        columntype = "varbinary(255)";
                        break;
                }
                CreateTableInsertCommand.Add(string.Format("{0} {1}", columnname, columntype));
            }
            return string.Join(", ", CreateTableInsertCommand.ToArray());
        }

        #region check tables
        /// <summary>
        /// Existence is inferred from whether SELECT COUNT(*) runs without throwing; any exception,
        /// including a failed connection or login, returns false. On SQL Server the name is
        /// bracketed with each ] doubled, so "a]b" becomes "[a]]b]"; MySQL receives the name
        /// unchanged.
        /// </summary>
        private static bool IsTableExists(string TableName, StorageType TargetServerType, string ConnectionString)
        {
            System.Data.Common.DbCommand cmd; System.Data.Common.DbConnection cn;
            switch (TargetServerType)
            {
                case StorageType.MsSql:
                    {
                        cn = new SqlConnection(ConnectionString);
                        cmd = new SqlCommand(string.Format("SELECT COUNT(*) FROM [{0}]", TableName.Replace("]", "]]")), (SqlConnection)cn);
                        break;
                    }
                case StorageType.MySql:
                    {
                        cn = new MySqlConnection(ConnectionString);
                        cmd = new MySqlCommand(string.Format("SELECT COUNT(*) FROM {0}", TableName), (MySqlConnection)cn);
                        break;
                    }
                default:
                    throw new Exception(string.Format("Unsupported storage"));
            }
            try
            {
                cn.Open();
                // ExecuteNonQuery is used only to run the query; the count itself is discarded.
                cmd.ExecuteNonQuery();
                return true;
            }
            catch
            {
                return false;
            }
            finally
            {
                // Runs on every path, including after the return in the try, so the connection is
                // always closed.
                cn.Close();
            }
        }

        /// <summary>
        /// Same pattern as IsTableExists: true only when DROP TABLE executes without an exception,
        /// with the same bracket escaping on SQL Server.
        /// </summary>
        private static bool DropStorageTable(string TableName, StorageType TargetServerType, string ConnectionString)
        {
            System.Data.Common.DbCommand cmd; System.Data.Common.DbConnection cn;
            switch (TargetServerType)
            {
                case StorageType.MsSql:
                    {
                        cn = new SqlConnection(ConnectionString);
                        cmd = new SqlCommand(string.Format("DROP TABLE [{0}]", TableName.Replace("]", "]]")), (SqlConnection)cn);
                        break;
                    }
                case StorageType.MySql:
                    {
                        cn = new MySqlConnection(ConnectionString);
                        cmd = new MySqlCommand(string.Format("DROP TABLE {0}", TableName), (MySqlConnection)cn);
                        break;
                    }
                default:
                    throw new Exception(string.Format("Unsupported storage"));
            }
            try
            {
                cn.Open();
                cmd.ExecuteNonQuery();
                return true;
            }
            catch
            {
                return false;
            }
            finally
            {
                cn.Close();
            }
        }

        #endregion

        /// <summary>
        /// Index 0 means no ID column. Reporting structures are preselected on SQL Server and
        /// disabled for any other storage type, matching the SQL Server-only check in
        /// CreateSpecialStructures.
        /// </summary>
        private void frmCreateTableDlg_Load(object sender, EventArgs e)
        {
            cmbPrimaryKey.SelectedIndex = 0;
            if (TargetServerType == StorageType.MsSql)
                chkCreateReportingStruct.Checked = true;
            else
                chkCreateReportingStruct.Enabled = false;

        }
    }
}
