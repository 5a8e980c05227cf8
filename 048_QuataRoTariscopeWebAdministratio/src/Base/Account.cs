/*
 * Reads abonent account numbers from the Abonents table. GetAccounts returns every abonent's ID
 * and account number in account-number order. GetAbonentID looks up the ID for one account number
 * and returns 0 when none is found or the query fails.
 */
using System.Data;
using System.Data.Common;
using Microsoft.Data.SqlClient;
using QuataRo.Tariscope.WebAdministration.Settings;

namespace QuataRo.Tariscope.WebAdministration.Managers.Base
{
    public class Account
    {
        #region Properties
        public int SubscriberID { get; set; }

        public string AccountName { get; set; }

        #endregion

        #region Ctors

        public Account()
        {
            this.SubscriberID = 0;
            this.AccountName = "";
        }
        #endregion

        /// <summary>
        /// A new Account is created after each row is added, so every list entry is a separate
        /// object. A NULL AccountID leaves AccountName as an empty string.
        /// </summary>
        public System.Collections.Generic.List<Account> GetAccounts()
        {
            Account Acc = new Account();
            System.Collections.Generic.List<Account> AccList = new System.Collections.Generic.List<Account>();
            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
	            using (SqlDataReader reader = MSSQL.NewQuery(connection, "SELECT ID, AccountID FROM Abonents ORDER BY AccountID ASC", 30)
                       .ExecuteReader())
	            {
		            while (reader.Read())
		            {
			            Acc.SubscriberID = (int) reader["ID"];
			            if (!reader.GetValue(1).Equals(System.DBNull.Value))
				            Acc.AccountName = (string) reader["AccountId"];
			            AccList.Add(Acc);
			            Acc = new Account();
		            }
	            }
            }

            return AccList;
        }

        public int GetAbonentID(string accountID)
        {
            int Abonent = 0;
            try
            {
                using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
	            {
		            // The connection is opened here only if GetConnection returned it closed.
		            if (connection.State != ConnectionState.Open)
			            connection.Open();
		            using (SqlCommand command = new SqlCommand("SELECT ID FROM Abonents WHERE AccountId = @AccountId", connection) { CommandTimeout = 30 })
		            {
			            // A null accountID is sent to the query as an empty string.
			            command.Parameters.AddWithValue("@AccountId", (object) accountID ?? string.Empty);
			            using (SqlDataReader reader = command.ExecuteReader())
			            {
				            // If several abonents share the account number, the ID from the last
				            // row read is returned.
				            while (reader.Read())
					            Abonent = (int) reader["ID"];
			            }
		            }
	            }
            }
            catch (System.Exception ex)
            {
                // Errors are logged rather than rethrown, so a caller gets 0 both on failure and
                // when no account matches.
                Logger.Error(string.Format("An error has occured when get AbonentID: {0}", ex));
            }
            return Abonent;
        }
    }
}
