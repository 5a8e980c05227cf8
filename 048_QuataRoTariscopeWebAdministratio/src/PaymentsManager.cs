/*
 * Keeps an editable in-memory list of payments, wrapped as PaymentItemModel, and writes it to the
 * database through Accounts.AddPayment. SetPayments fills or clears the list,
 * DeletePaymentFromList and GetPayment find entries by ID, and Save posts every entry. GetAbonents
 * and GetAbonents2 return abonents as sorted, tilde-separated strings for selection.
 */
using Microsoft.Data.SqlClient;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Models;
using QuataRo.Tariscope.WebAdministration.Settings;
using System.Collections.Generic;
using System.Linq;

namespace QuataRo.Tariscope.WebAdministration.Managers
{
    public class PaymentsManager
    {
        /// <summary>
        /// Each item is ID~FullName~FirstDN, with AccountId in place of ID in the second query.
        /// Under the default null concatenation setting, a null FullName makes the whole item null
        /// so that abonent is filtered out, while a missing FirstDN becomes a space. Sorting is by
        /// text, so "10~" comes before "2~".
        /// </summary>
        private const string LOAD_ABONENTS = @"SELECT ITEM FROM (SELECT (CONVERT(NVARCHAR, ID) + '~' + FullName + '~' + ISNULL(FirstDN, ' ')) AS ITEM FROM ab_mc_abonents)D WHERE ITEM IS NOT NULL ORDER BY ITEM";
        private const string LOAD_ABONENTS2 = @"SELECT ITEM FROM (SELECT (CONVERT(NVARCHAR, AccountId) + '~' + FullName + '~' + ISNULL(FirstDN, ' ')) AS ITEM FROM ab_mc_abonents2)D WHERE ITEM IS NOT NULL ORDER BY ITEM";

        public List<PaymentItemModel> Payments { get; set; }
        public void SetPayments()
        {
            Payments = new List<PaymentItemModel>();
        }

        public void SetPayments(List<PaymentModel> paymets)
        {
            Payments = new List<PaymentItemModel>();
            foreach (PaymentModel item in paymets)
                Payments.Add(new PaymentItemModel(item));
        }

        public List<string> GetAbonents()
        {
            var items = new List<string>();
            using (SqlConnection conn = TariscopeSettings.Connection.GetConnection())
            {
                using (SqlCommand command = MSSQL.NewQuery(conn, LOAD_ABONENTS))
                {
                    using (var reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            items.Add(reader[0].ToString());
                        }
                    }
                }
            }
            return items;
        }

        public List<string> GetAbonents2()
        {
            var items = new List<string>();
            using (SqlConnection conn = TariscopeSettings.Connection.GetConnection())
            {
                using (SqlCommand command = MSSQL.NewQuery(conn, LOAD_ABONENTS2))
                {
                    using (var reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            items.Add(reader[0].ToString());
                        }
                    }
                }
            }
            return items;
        }

        public void DeletePaymentFromList(string ID)
        {
            // If no item has this ID, Remove receives null and the list stays unchanged.
            Payments.Remove(Payments.FirstOrDefault(x => x.ID == ID));
        }

        public PaymentItemModel GetPayment(string ID)
        {
            var pay = Payments.FirstOrDefault(x => x.ID == ID);
            // An unknown ID gives a new empty item, which is not added to the list.
            if (pay != null)
                return  pay;
            else
                return new PaymentItemModel(new PaymentModel());
        }

        public int Save()
        {
            int imported = 0;
            // Returns how many payments were written; each payment is tried on its own.
            if (Payments == null || Payments.Count == 0)
                return 0;
            using (var conn = QuataRo.Tariscope.WebAdministration.Settings.TariscopeSettings.Connection.GetConnection())
            {
                Accounts Account = new Accounts(conn);
                foreach (var p in Payments)
                {
                    try
                    {
                        // A payment that fails, including one whose null AbonentId makes the cast
                        // throw, is skipped without notice and not counted, and the remaining
                        // payments are still written.
                        Account.AddPayment((int)p.Payment.AbonentId, p.Payment.PaymentDate, p.Payment.Amount, p.Payment.Description ?? string.Empty, p.Payment.BankName ?? string.Empty, (int)p.Payment.PaymentType);
                        imported++;
                    }
                    catch { }
                }
            }
            return imported;
        }
    }
}
