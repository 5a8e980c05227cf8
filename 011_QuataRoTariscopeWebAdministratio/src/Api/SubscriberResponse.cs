/*
 * Creates a subscriber record with its first rate plan history entry and returns the new id with
 * the name and account number. CreateSubscriber runs both inserts in one transaction on one
 * connection. It reads the new ID from the first statement and passes it to the second, so the two
 * steps must stay in this order. Any failure yields id 0 instead of an exception.
 */
using System;
using QuataRo.Tariscope.WebAdministration.Settings;
using Microsoft.Data.SqlClient;

namespace QuataRo.Tariscope.WebAdministration.Models.Api
{
    public class SubscriberResponse
    {
        public int id;
        public string accountnumber;
        public string fullname;

        public SubscriberResponse()
        {
            id = 0;
            accountnumber = string.Empty;
            fullname = string.Empty;
        }
        /// <summary>
        /// Inserts the subscriber and then the first plan history row on one connection, in one
        /// transaction. If either insert fails, neither row stays and the returned id is 0. The
        /// returned object is new, and the instance this method is called on is not changed.
        /// </summary>
        public SubscriberResponse CreateSubscriber(string fullname, int departmentid, int subscribertype, string connectiondate, string contractnumber, string contractdate, string accountnumber, string personalcode, string edrpou, string taxcode, string bankcode, string bankname, string bankaccount, int rateplanid, int nodeid)
        {
            SubscriberResponse Abonent = new SubscriberResponse();
            Abonent.fullname = fullname;
            Abonent.accountnumber = accountnumber;
            try
            {
                // BeginTransaction works only on an open connection. Both commands are given the
                // transaction, because SqlClient refuses to run a command on a connection with a
                // pending local transaction unless the command is enlisted in it.
                using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
                using (SqlTransaction transaction = connection.BeginTransaction())
                {
                    // DisconnectDate is fixed at 3000-01-01 as an open end. The appended SELECT
                    // SCOPE_IDENTITY() result gives the ID of this insert.
                    SqlCommand CreateQuery = new SqlCommand("INSERT INTO Abonents (FullName, DepartmentID, AbonentType, ConnectDate, ContractID, ContractDate, AccountId, PersonalCode, Code, TaxCode, BankMFO, BankName, BankAccount, AbonentPlaneID, DisconnectDate, NodeID) VALUES (@fullname, @departmentid, @subscribertype, @connectiondate, @contractnumber, @contractdate, @accountnumber, @personalcode, @edrpou, @taxcode, @bankcode, @bankname, @bankaccount, @rateplanid, '3000-01-01', @nodeid)SELECT SCOPE_IDENTITY()", connection, transaction);
                    CreateQuery.Parameters.AddWithValue("@fullname", fullname);
                    CreateQuery.Parameters.AddWithValue("@departmentid", departmentid);
                    CreateQuery.Parameters.AddWithValue("@subscribertype", subscribertype);
                    CreateQuery.Parameters.AddWithValue("@connectiondate", connectiondate);
                    CreateQuery.Parameters.AddWithValue("@contractnumber", contractnumber);
                    CreateQuery.Parameters.AddWithValue("@contractdate", contractdate);
                    CreateQuery.Parameters.AddWithValue("@accountnumber", accountnumber);
                    CreateQuery.Parameters.AddWithValue("@personalcode", personalcode);
                    CreateQuery.Parameters.AddWithValue("@edrpou", edrpou);
                    CreateQuery.Parameters.AddWithValue("@taxcode", taxcode);
                    CreateQuery.Parameters.AddWithValue("@bankcode", bankcode);
                    CreateQuery.Parameters.AddWithValue("@bankname", bankname);
                    CreateQuery.Parameters.AddWithValue("@bankaccount", bankaccount);
                    CreateQuery.Parameters.AddWithValue("@rateplanid", rateplanid);
                    CreateQuery.Parameters.AddWithValue("nodeid", nodeid);
                    // Reads this insert's identity from the appended SELECT SCOPE_IDENTITY().
                    using (SqlDataReader reader = CreateQuery.ExecuteReader())
                    {
                        // SCOPE_IDENTITY returns a numeric value, which the reader yields as
                        // decimal, so Convert.ToInt32 is used where a plain int cast would throw.
                        while (reader.Read())
                        {
                            Abonent.id = Convert.ToInt32(reader[0]);
                        }
                    }
                    // contractdate is used again as the plan's FromDate, so the plan history
                    // starts at the contract date, not at connectiondate.
                    SqlCommand CreateQuery_rateplanHistory = new SqlCommand("INSERT INTO AbonentPlansHistory (AbonentId, AbonentPlaneID, FromDate) VALUES (@subscriberid, @rateplanid, @contractdate)", connection, transaction);
                    CreateQuery_rateplanHistory.Parameters.AddWithValue("@subscriberid", Abonent.id);
                    CreateQuery_rateplanHistory.Parameters.AddWithValue("@rateplanid", rateplanid);
                    CreateQuery_rateplanHistory.Parameters.AddWithValue("@contractdate", contractdate);
                    CreateQuery_rateplanHistory.ExecuteNonQuery();
                    // Commit is the last step. Leaving the using block without it disposes the
                    // transaction, and disposal rolls back both inserts.
                    transaction.Commit();
                }
            }
            catch
            {
                // The exception is dropped without logging, so the caller can detect failure only
                // by id 0. The name and account number are still filled.
                Abonent.id = 0;
            }
            return Abonent;
        }
    }
}
