using System.Data.SqlClient;
using System.Globalization;
using System.Threading;
using QuataRo.Shared.Dialogs;

namespace QuataRo.Tariscope.WebAdministration.ConnectionDialog
{
    /// <summary>
    /// The SQL Server connection dialog of the Tariscope tools: 051's SQLConnectDialog with a catalog
    /// that can be fixed and a hidden catalog that the caller really connects to.
    /// </summary>
    public class SQLConnectionDialog : SQLConnectDialog
    {
        private string hiddenDatabase;

        public SQLConnectionDialog(SqlConnectionStringBuilder connection)
            : base(connection.ConnectionString)
        {
        }

        /// <summary>
        /// Shows the dialog in the given UI language (a culture name such as "en" or "ru").
        /// </summary>
        public SQLConnectionDialog(SqlConnectionStringBuilder connection, string language)
            : base(SetLanguage(connection, language))
        {
        }

        private static string SetLanguage(SqlConnectionStringBuilder connection, string language)
        {
            try
            {
                Thread.CurrentThread.CurrentUICulture = CultureInfo.GetCultureInfo(language);
            }
            catch (CultureNotFoundException)
            {
            }
            return connection.ConnectionString;
        }

        /// <summary>
        /// The catalog the caller connects to instead of the one shown (e.g. master for a restore of
        /// the shown database). While one is set the dialog does not open a test connection: the
        /// shown catalog may not exist yet, and the caller opens the hidden one itself.
        /// </summary>
        public string HiddenDatabase
        {
            get { return this.hiddenDatabase; }
            set
            {
                this.hiddenDatabase = value;
                this.TryConnect = string.IsNullOrEmpty(value);
            }
        }

        /// <summary>
        /// Shows the catalog and locks it, so only the server and the credentials can be changed.
        /// </summary>
        public void SetupAndLockCataloge(string catalog)
        {
            this.ConnectionInfo.InitialCatalog = catalog;
            this.cmbDatabaseName.Text = catalog;
            this.FixedDatabaseName = true;
        }

        public SqlConnectionStringBuilder GetConnectionBuilder()
        {
            return new SqlConnectionStringBuilder(this.ConnectionInfo.ConnectionString);
        }

        public string GetConnectionString()
        {
            return this.ConnectionInfo.ConnectionString;
        }

        /// <summary>
        /// The chosen connection with the hidden catalog in place of the shown one.
        /// </summary>
        public string GetConnectionWithHidenString()
        {
            SqlConnectionStringBuilder builder = this.GetConnectionBuilder();
            if (!string.IsNullOrEmpty(this.HiddenDatabase))
            {
                builder.InitialCatalog = this.HiddenDatabase;
            }
            return builder.ConnectionString;
        }
    }
}
