/*
 * Loads payment rows from AccountHistory and returns them as Payments objects. Either every
 * nonzero payment of one subscriber within a period is loaded, or a single row by its ID.
 * GetPayments picks one of two fixed queries by paymentid, binds all four parameters each time and
 * copies each row into a new object.
 */
using System.Collections.Generic;
using QuataRo.Tariscope.WebAdministration.Settings;
using QuataRo.Shared.Extensions;
using Microsoft.Data.SqlClient;

namespace QuataRo.Tariscope.WebAdministration.Models.Api
{
    public class Payments
    {
        public int subscriberid;
        public int paymentid;
        public string paymentday;
        public decimal payment;
        public int paymenttype;
        public string bank;

        public Payments()
        {
            subscriberid = 0;
            paymentid = 0;
            paymentday = "";
            payment = 0;
            paymenttype = 0;
            bank = "";
        }
        /// <summary>
        /// With paymentid 0, a row matches only when its whole FromDate to ToDate span lies inside
        /// the range and Payment is not 0. Any other paymentid ignores id and the dates. There is
        /// no catch, so errors reach the caller unlogged.
        /// </summary>
        public List<Payments> GetPayments(int id, string fromdate, string todate, int paymentid)
        {
            Payments payment = new();
            List<Payments> paymentlist = new();
            string query = "";
            if(paymentid == 0)
            {
                query = "SELECT ID, AbonentID, RecDate, Payment, PaymentType, BankAuthority FROM AccountHistory WHERE FromDate >= @fromdate AND ToDate <= @todate AND AbonentID = @id AND Payment <> 0";
            }
            else
            {
                query = "SELECT ID, AbonentID, RecDate, Payment, PaymentType, BankAuthority FROM AccountHistory WHERE ID = @paymentid";
            }

            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
                SqlCommand command = MSSQL.NewQuery(connection, query);
                // Null dates are sent as empty strings and converted by the server.
                command.Parameters.AddWithValue("@fromdate", fromdate ?? string.Empty);
                command.Parameters.AddWithValue("@todate", todate ?? string.Empty);
                command.Parameters.AddWithValue("@id", id);
                command.Parameters.AddWithValue("@paymentid", paymentid);
                using (SqlDataReader reader = command.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        payment.paymentid = (int)reader["ID"];
                        payment.subscriberid = (int)reader["AbonentID"];
                        // RecDate becomes text through ToString, which follows the current
                        // culture. A NULL BankAuthority becomes an empty string, because DBNull
                        // converts to empty text.
                        payment.paymentday = reader["RecDate"].ToString();
                        payment.payment = (decimal)reader["Payment"];
                        payment.paymenttype = (int)reader["PaymentType"];
                        payment.bank = reader["BankAuthority"].ToString();
                        // A new object is created after each add, so list entries stay distinct.
                        paymentlist.Add(payment);
                        payment = new Payments();
                    }
                    return paymentlist;
                }
            }
        }
    }
}
