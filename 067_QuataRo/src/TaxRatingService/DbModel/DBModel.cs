/*
 * Reads and writes SQL Server tables that tie the SureTax tax catalog and exemptions to local
 * services, subscribers, account-history charges and tax records. Every database call opens a new
 * SqlConnection from the static ConnectionString inside a using block, runs one statement or
 * reader, and closes it, so no state carries between calls except that string and the adapter
 * field. Methods that add links or taxes first call an Is...Exist query, which returns the string
 * "true" or an empty string, and they return early on "true". The charge methods read unrated rows
 * for a month, and the tax write-back methods record results against those rows by ID. Only
 * GetRowInfo catches exceptions, and it reports them through OnMessage; the other methods let them
 * propagate to the caller.
 */
using System;
using System.Collections.Generic;
using Microsoft.Data.SqlClient;

using QuataRo.Tariscope.WebAdministration.SureTax.EventArgs;
using TaxRatingService.Rating;
using System.Linq;
using System.Data;
using System.Data.Common;
using QuataRo.Tariscope.WebAdministration.SureTax.Models;

namespace TaxRatingService.DbModel
{
    public class DBModel
    {
        /// <summary>
        /// Used only to write the month bounds into the GetChargedServices query text; day 5 of
        /// month 3 at 07:00:00 renders as yyyy0305 07:00:00, a digits-only date with no separators.
        /// </summary>
        private const string DATETIME_ISO_8601_FORMAT = "yyyyMMdd HH:mm:ss";

        /// <summary>
        /// Static and shared by all instances, so it must be assigned before any method runs; while
        /// it is empty, conn.Open throws.
        /// </summary>
        public static string ConnectionString = "";
        /// <summary>
        /// Holds the adapter from the most recent GetLinks or GetExemptions call and is replaced on
        /// the next call; no other method reads it.
        /// </summary>
        private SqlDataAdapter adapter;

        /// <summary>
        /// Raised only by GetRowInfo, carrying the message of the exception it caught.
        /// </summary>
        public event MessageEventHandler OnMessage;

        /// <summary>
        /// Runs text with no parameters. Methods such as ClearSTServices and
        /// DeleteDuplicatesFromServices use this overload for fixed statements.
        /// </summary>
        public void ExecuteSqlCommand(string command)
        {
            using (SqlConnection conn = new SqlConnection(ConnectionString))
            {
                SqlCommand comm = new SqlCommand(command, conn);
                conn.Open();
                comm.ExecuteNonQuery();
            }
        }

        /// <summary>
        /// Parameterized counterpart used by every insert, update and delete in this class that
        /// takes caller values.
        /// </summary>
        private void ExecuteSqlCommand(string command, params SqlParameter[] parameters)
        {
            using (SqlConnection conn = new SqlConnection(ConnectionString))
            {
                SqlCommand comm = CreateCommand(command, conn, parameters);
                conn.Open();
                comm.ExecuteNonQuery();
            }
        }

        /// <summary>
        /// Only attaches the parameters and does not open the connection; callers open it before
        /// executing.
        /// </summary>
        private static SqlCommand CreateCommand(string command, SqlConnection conn, params SqlParameter[] parameters)
        {
            SqlCommand comm = new SqlCommand(command, conn);
            comm.Parameters.AddRange(parameters);
            return comm;
        }

        /// <summary>
        /// A null value becomes an empty string, so the statement always gets a bound value; for
        /// example, a null description is stored as '' and not as NULL.
        /// </summary>
        private static SqlParameter Param(string name, object value)
        {
            return new SqlParameter(name, value ?? string.Empty);
        }

        /// <summary>
        /// Returns the SureTax service catalog as a list in reader order, or an empty list for an
        /// empty table. Column 0 is cast directly to int, so a non-int ID column throws
        /// InvalidCastException.
        /// </summary>
        public void GetSTServices(out List<SureTaxServiceType> stServ)
        {
            stServ = new List<SureTaxServiceType>();
            var service = new SureTaxServiceType();
            string strset = "SELECT ID, TaxKey, DescriptionT FROM SureTaxServices";

            using (SqlConnection conn = new SqlConnection(ConnectionString))
            {

                conn.Open();
                SqlDataReader reader = new SqlCommand(strset, conn).ExecuteReader();
                if (reader.HasRows)
                {
                    while (reader.Read())
                    {
                        service = new SureTaxServiceType();
                        service.ID = (int)reader.GetValue(0);
                        service.Key = reader.GetValue(1).ToString();
                        service.Description = reader.GetValue(2).ToString();

                        stServ.Add(service);
                    }
                }
                reader.Close();
            }
        }
        /// <summary>
        /// Maps local service ID to name. Dictionary.Add throws ArgumentException if an ID appears
        /// twice in the result.
        /// </summary>
        public void GetTSServices(out Dictionary<int, string> tsServ)
        {
            tsServ = new Dictionary<int, string>();
            string strset = "SELECT ID, NAME FROM SERVICES";

            using (SqlConnection conn = new SqlConnection(ConnectionString))
            {

                conn.Open();
                SqlDataReader reader = new SqlCommand(strset, conn).ExecuteReader();
                if (reader.HasRows)
                {
                    while (reader.Read())
                    {
                        tsServ.Add((int)reader.GetValue(0), reader.GetValue(1).ToString());
                    }
                }
                reader.Close();
            }
        }
        public void AddSTService(string key, string descript)
        {
            string cmd = "INSERT INTO SureTaxServices(TaxKey,DescriptionT) values (@key,@descript)";
            ExecuteSqlCommand(cmd, Param("@key", key), Param("@descript", descript));
        }
        /// <summary>
        /// Deletes every row of SureTaxServices, since the statement has no WHERE clause.
        /// </summary>
        public void ClearSTServices()
        {
            string cmd = "DELETE SureTaxServices";
            ExecuteSqlCommand(cmd);

        }
        /// <summary>
        /// Links a local service, found by name, to a SureTax service, found by key prefix. If
        /// several rows match either lookup, the loop keeps the ID from the last row read.
        /// </summary>
        public void LinkServices(string tsService, string stService)
        {
            string tsid = "";
            string stid = "";
            string strget;


            strget = "SELECT ID FROM SERVICES WHERE Name=@name";

            using (SqlConnection conn = new SqlConnection(ConnectionString))
            {
                conn.Open();
                SqlDataReader reader = CreateCommand(strget, conn, Param("@name", tsService)).ExecuteReader();
                if (reader.HasRows)
                {
                    while (reader.Read())
                    {
                        tsid = reader.GetValue(0).ToString();
                    }
                }
                reader.Close();

                strget = "SELECT ID FROM SureTaxServices WHERE TaxKey=@key";

                // Only the first six characters of stService are matched against TaxKey, so
                // "ABCDEF extra" looks up ABCDEF; a string shorter than six characters makes
                // Substring throw ArgumentOutOfRangeException.
                reader = CreateCommand(strget, conn, Param("@key", stService.Substring(0, 6))).ExecuteReader();
                if (reader.HasRows)
                {
                    while (reader.Read())
                    {
                        stid = reader.GetValue(0).ToString();
                    }
                }
                reader.Close();
            }

            // Nothing is inserted if either lookup found no row. It is also skipped if the local
            // service already has any link, because IsLinkExist checks only TSServiceID, so this
            // path gives a local service at most one SureTax link.
            if (tsid == "" || stid == "" || IsLinkExist(tsid) == "true")
                return;

            strget = "INSERT INTO SureTaxLink(STServiceID,TSServiceID) values (@stid,@tsid)";
            ExecuteSqlCommand(strget, Param("@stid", stid), Param("@tsid", tsid));

        }
        /// <summary>
        /// ROW_NUMBER restarts at 1 within each TaxKey, and ORDER BY (SELECT 0) imposes no order,
        /// so which row of a duplicate group survives is not defined. Deleting from the CTE deletes
        /// the underlying SureTaxServices rows where RN &gt; 1; for three rows with key K, two are
        /// removed.
        /// </summary>
        public void DeleteDuplicatesFromServices()
        {
            string strDelQuery = "WITH cte AS(SELECT ROW_NUMBER() OVER(PARTITION BY[TaxKey] ORDER BY(SELECT 0)) RN FROM[SureTaxServices]) DELETE FROM cte WHERE  RN > 1; ";

            ExecuteSqlCommand(strDelQuery);
        }
        /// <summary>
        /// Fills a DataSet from the viSTLinks view and returns it from inside the using block, so
        /// the connection is disposed after the fill.
        /// </summary>
        public DataSet GetLinks()
        {
            using (SqlConnection conn = new SqlConnection(ConnectionString))
            {
                string strset = "SELECT * FROM viSTLinks";
                conn.Open();
                adapter = new SqlDataAdapter(strset, conn);
                DataSet ds = new DataSet();
                adapter.Fill(ds);
                return ds;

            }
        }
		
		/// <summary>
		/// Reads the same viSTLinks view as GetLinks but maps each row through the
		/// RelatedServicesModel constructor that takes the open reader, so the list must be built
		/// before the reader is disposed.
		/// </summary>
		public List<RelatedServicesModel> LoadRelatedLinks()
        {
            List<RelatedServicesModel> list = new List<RelatedServicesModel>();
            using (var connection = new SqlConnection(ConnectionString)) 
            {
                var command = "SELECT * FROM viSTLinks";
                connection.Open();
                using (SqlDataReader reader = new SqlCommand(command, connection).ExecuteReader())
                {
                    while (reader.Read())
                    {
                        list.Add(new RelatedServicesModel(reader));
                    }
                }
            }
            return list;
        }

        /// <summary>
        /// IF EXISTS produces a one-row result 'true' only when the view exists; otherwise there is
        /// no result row and the method returns an empty string.
        /// </summary>
        public string IsViewExist(string name)
        {
            string strValue = "";
            string strget = "IF EXISTS(select * FROM sys.views where name = @name) SELECT 'true'";

            using (SqlConnection conn = new SqlConnection(ConnectionString))
            {
                conn.Open();
                SqlDataReader reader = CreateCommand(strget, conn, Param("@name", name)).ExecuteReader();
                if (reader.HasRows)
                {
                    while (reader.Read())
                    {
                        strValue = reader.GetValue(0).ToString();
                    }
                }
                reader.Close();
            }

            return strValue;
        }
        /// <summary>
        /// Takes database IDs, not names or keys, with the SureTax service ID first and the local
        /// service ID second.
        /// </summary>
        public void DeleteLink(string STService, string TSService)
        {
            var delquery = "DELETE FROM SureTaxLink where SureTaxLink.STServiceID = @stid AND SureTaxLink.TSServiceID = @tsid";
            ExecuteSqlCommand(delquery, Param("@stid", STService), Param("@tsid", TSService));
            
        }
        


        #region

        /// <summary>
        /// Returns the account-history charges recorded in the calendar month of month, whatever
        /// the day and time of month itself.
        /// </summary>
        public List<AccHistoryModel> GetChargedServices(bool recharge, DateTime month)
        {
            DateTime monthBegin = new DateTime(month.Year, month.Month, 1, 0, 0, 0);
            // DaysInMonth picks the last day, so a February in a leap year ends on the 29th at
            // 23:59:59. BETWEEN includes both bounds.
            DateTime monthEnd = new DateTime(month.Year, month.Month, DateTime.DaysInMonth(month.Year, month.Month), 23, 59, 59);
            List<AccHistoryModel> values = new List<AccHistoryModel>();


            // The query text ends with a space so that the optional filter can be appended
            // directly.
            string strget = "SELECT AbonentID,ServiceID,Charge,ID FROM AccountHistory WHERE RecDate BETWEEN '" + monthBegin.ToString(DATETIME_ISO_8601_FORMAT) + "' AND '" + monthEnd.ToString(DATETIME_ISO_8601_FORMAT) + "' ";

            // Without recharge, only rows whose Tax is still 0 are returned. With recharge, every
            // row in the month is returned, including ones already taxed.
            if (!recharge)
            {
                strget = strget + "AND Tax = 0";
            }

            using (SqlConnection conn = new SqlConnection(ConnectionString))
            {
                AccHistoryModel sing;
                conn.Open();
                SqlDataReader reader = new SqlCommand(strget, conn).ExecuteReader();
                if (reader.HasRows)
                {
                    while (reader.Read())
                    {
                        // Charge is converted through its string form with double.Parse under the
                        // current culture; the IDs are kept as strings for the later parameterized
                        // calls.
                        sing = new AccHistoryModel() { AbonentID = reader.GetValue(0).ToString(), ServiceID = reader.GetValue(1).ToString(), Charge = double.Parse(reader.GetValue(2).ToString()), ID = reader.GetValue(3).ToString() };
                        values.Add(sing);
                    }
                }
                reader.Close();
            }
            return values;
        }


        /// <summary>
        /// Subscribers with TaxCode '1', each with the lower-cased, comma-separated entries of
        /// PrivilegesInfo.
        /// </summary>
        public List<NonProfitAbonent> GetNonProfitAbonents()
        {
            var NonProfitAbonents = new List<NonProfitAbonent>();
            string strget = "SELECT ID, PrivilegesInfo FROM Abonents WHERE TaxCode = '1'";

            using (SqlConnection conn = new SqlConnection(ConnectionString))
            {
                conn.Open();
                SqlDataReader reader = new SqlCommand(strget, conn).ExecuteReader();
                if (reader.HasRows)
                {
                    while (reader.Read())
                    {
                        int id = (int)reader.GetValue(0);
                        // Entries are not trimmed, so "A, B" yields "a" and " b". A NULL or empty
                        // PrivilegesInfo yields a one-element list holding an empty string.
                        string[] array = reader.GetValue(1).ToString().Split(',');
                        NonProfitAbonents.Add(new NonProfitAbonent()
                        {
                            ID = id,
                            TaxeFree = array.Select(item => item.ToLower()).ToList()
                        });
                    }
                }
                reader.Close();
            }
            return NonProfitAbonents;
        }

        /// <summary>
        /// Resolves the AbonentServices row with ID tsid to its service, then returns the SureTax
        /// key linked to that service through viSTLinks, taking the first row only.
        /// </summary>
        public string GetKey(string tsid)
        {
            string value = "";
            string strget = "SELECT SureTaxServiceKey FROM viSTLinks WHERE TSID = (SELECT ServiceID From AbonentServices where id = @id)";

            using (SqlConnection conn = new SqlConnection(ConnectionString))
            {
                conn.Open();
                SqlDataReader reader = CreateCommand(strget, conn, Param("@id", tsid)).ExecuteReader();
                // With no matching row HasRows is false, so the method returns an empty string;
                // the exception branch runs only if HasRows is true but Read returns false.
                if (reader.HasRows)
                {
                    if (reader.Read())
                    {
                        value = reader.GetValue(0).ToString();
                    }
                    else
                        throw new Exception("No linked Tariscope services !");
                }
                reader.Close();
            }
            return value;
        }

        /// <summary>
        /// Builds a readable description of one AccountHistory row, such as "Subscriber (ID: 5,
        /// Name: X), Service (ID: 7, Name: Y)". The service ID shown is the Services ID reached
        /// through AbonentServices.
        /// </summary>
        public string GetRowInfo(int rowid)
        {
            string value = "";
            try
            {
                // rowid is an int, so the interpolated text is always a plain number. The full
                // joins leave columns empty when related rows are absent, and if several rows come
                // back, the last one read wins.
                string strget = "select AH.AbonentID, A.LastName,S.ID, S.Name from AccountHistory as AH " +
                                "full join Abonents as A on A.ID = AH.AbonentID " +
                                "full join AbonentServices as ACS on ACS.ID = AH.ServiceID " +
                                "full join Services as S on S.ID = ACS.ServiceID " +
                                $"where AH.ID = {rowid}";

                using (SqlConnection conn = new SqlConnection(ConnectionString))
                {
                    conn.Open();
                    SqlDataReader reader = new SqlCommand(strget, conn).ExecuteReader();
                    if (reader.HasRows)
                    {
                        while (reader.Read())
                        {
                            value = "Subscriber (ID: " + reader.GetValue(0).ToString() +
                                                    ", Name: " + reader.GetValue(1).ToString() +
                                                    "), Service (ID: " + reader.GetValue(2).ToString() +
                                                    ", Name: " + reader.GetValue(3).ToString() + ")";
                        }
                    }
                    reader.Close();
                }
            }
            catch (Exception ex)
            {
                // Errors are reported to OnMessage subscribers and not rethrown; the caller then
                // gets an empty string, or no text at all if no handler is attached.
                OnMessage?.Invoke(this, new MessageEventArgs(ex.Message));
            }

            return value;
        }

        /// <summary>
        /// Returns the zip code and street of the first address row joined to the subscriber. If
        /// there is none, the model is returned with its properties unset.
        /// </summary>
        public AddrModel GetAddr(string abonent)
        {
            AddrModel addr = new AddrModel();
            string strget = @"SELECT Adr.ZipCode, Adr.Street
                        FROM Addresses as Adr
                        JOIN AbonentAddresses AS AA ON Adr.ID = AA.AddressesId
                        JOIN Abonents AS Ab ON AA.AbonentId = Ab.ID
                        WHERE Ab.ID = @id";

            using (SqlConnection conn = new SqlConnection(ConnectionString))
            {
                conn.Open();
                SqlDataReader reader = CreateCommand(strget, conn, Param("@id", abonent)).ExecuteReader();
                if (reader.HasRows)
                {
                    if (reader.Read())
                    {
                        addr.Street = reader.GetValue(1).ToString();
                        addr.ZipCode = reader.GetValue(0).ToString();
                    }
                }
                reader.Close();
            }
            return addr;
        }
        /// <summary>
        /// Name and billing period of the service behind an AbonentServices ID. A NULL Period turns
        /// into an empty string and makes int.Parse throw FormatException.
        /// </summary>
        public ServiceModel GetServiceModel(string service)
        {
            ServiceModel serv = new ServiceModel();
            string strget = "SELECT Name, Period FROM Services WHERE ID= (SELECT ServiceID FROM AbonentServices WHERE ID= @id )";

            using (SqlConnection conn = new SqlConnection(ConnectionString))
            {
                conn.Open();
                SqlDataReader reader = CreateCommand(strget, conn, Param("@id", service)).ExecuteReader();
                if (reader.HasRows)
                {
                    if (reader.Read())
                    {
                        serv.Name = reader.GetValue(0).ToString();
                        serv.Period = int.Parse(reader.GetValue(1).ToString());
                    }
                }
                reader.Close();
            }
            return serv;
        }

        /// <summary>
        /// First DN of NumberType 1 for the subscriber, or an empty string if there is none.
        /// </summary>
        public string GetDNs(string abonent)
        {
            string value = "";
            string strget = "SELECT DN FROM DNs WHERE AbonentID=@id AND NumberType=1";

            using (SqlConnection conn = new SqlConnection(ConnectionString))
            {
                conn.Open();
                SqlDataReader reader = CreateCommand(strget, conn, Param("@id", abonent)).ExecuteReader();
                if (reader.HasRows)
                {
                    if (reader.Read())
                    {
                        value = reader.GetValue(0).ToString();
                    }
                }
                reader.Close();
            }
            return value;
        }

        /// <summary>
        /// Quantity of the subscribed service for a charge row, looked up by the row's ServiceID,
        /// which holds an AbonentServices ID.
        /// </summary>
        public int GetServiceQuantity(AccHistoryModel row)
        {
            int quant = 1;
            string strget = "select Amount from AbonentServices as A inner join Services as S on S.ID=A.ServiceID where A.ID=@id and S.Period <> -3";

            using (SqlConnection conn = new SqlConnection(ConnectionString))
            {
                conn.Open();
                SqlDataReader reader = CreateCommand(strget, conn, Param("@id", row.ServiceID)).ExecuteReader();
                // The value stays 1 when no row matches, including services whose Period is -3,
                // which the query excludes. A NULL Amount makes Convert.ToInt32 throw
                // InvalidCastException.
                if (reader.HasRows && reader.Read()) quant = Convert.ToInt32(reader.GetValue(0));
                reader.Close();
            }
            return quant;
        }

        /// <summary>
        /// Inserts a tax unless one with the same code and percentage already exists; name is
        /// written to both ShortName and FullName.
        /// </summary>
        public void AddTax(string name, string code, string percentage)
        {
            // Normalizes the decimal separator before both the duplicate check and the insert, so
            // "7,5" is compared and stored as "7.5".
            percentage = percentage.Replace(",", ".");
            if (IsTaxExist(code, percentage) == "true")
                return;

            string strget = "INSERT INTO Taxes(ShortName,FullName,Code,Percentage) values (@name,@name,@code,@percentage )";
            ExecuteSqlCommand(strget, Param("@name", name), Param("@code", code), Param("@percentage", percentage));

        }

        /// <summary>
        /// Returns "true" or an empty string, following the same pattern as IsViewExist. Percentage
        /// is bound as a string and compared to the column by SQL Server's conversion.
        /// </summary>
        public string IsTaxExist(string code, string percentage)
        {
            string strValue = "";
            string strget = "IF EXISTS(select * FROM Taxes where Code= @code AND Percentage= @percentage ) SELECT 'true'";

            using (SqlConnection conn = new SqlConnection(ConnectionString))
            {
                conn.Open();
                SqlDataReader reader = CreateCommand(strget, conn, Param("@code", code), Param("@percentage", percentage)).ExecuteReader();
                if (reader.HasRows)
                {
                    while (reader.Read())
                    {
                        strValue = reader.GetValue(0).ToString();
                    }
                }
                reader.Close();
            }

            return strValue;
        }


        /// <summary>
        /// Returns "true" when the local service has any SureTax link, whichever SureTax service it
        /// points to.
        /// </summary>
        public string IsLinkExist(string TSID)
        {
            string strValue = "";
            string strget = "IF EXISTS(select * FROM SureTaxLink where TSServiceID = @tsid) SELECT 'true'";

            using (SqlConnection conn = new SqlConnection(ConnectionString))
            {
                conn.Open();
                SqlDataReader reader = CreateCommand(strget, conn, Param("@tsid", TSID)).ExecuteReader();
                if (reader.HasRows)
                {
                    while (reader.Read())
                    {
                        strValue = reader.GetValue(0).ToString();
                    }
                }
                reader.Close();
            }

            return strValue;
        }


        /// <summary>
        /// Writes the computed tax back onto one AccountHistory row. A non-zero value takes the row
        /// out of GetChargedServices when recharge is false.
        /// </summary>
        public void AddToHistory(decimal amount, string id)
        {
            // decimal.ToString uses the current culture, so 12.34 may render as "12,34"; the
            // replace makes it "12.34" before it is bound as a string.
            string tax = amount.ToString();
            tax = tax.Replace(",", ".");

            string strget = "UPDATE AccountHistory SET Tax = @tax WHERE ID = @id";
            ExecuteSqlCommand(strget, Param("@tax", tax), Param("@id", id));

        }

        /// <summary>
        /// Appends one tax line for an AccountHistory row. Percentage and amount are normalized
        /// from comma to dot in the same way as in AddToHistory.
        /// </summary>
        public void AddToTaxHistory(string AHID, string descript, string percentage, string amount)
        {
            percentage = percentage.Replace(",", ".");
            amount = amount.Replace(",", ".");
            string strget = "INSERT INTO AccountHistoryTaxes(AHID,Description,Percentage,Amount) values (@ahid,@descript,@percentage,@amount )";
            ExecuteSqlCommand(strget, Param("@ahid", AHID), Param("@descript", descript), Param("@percentage", percentage), Param("@amount", amount));

        }
        /// <summary>
        /// Removes every AccountHistoryTaxes line for the given AccountHistory ID.
        /// </summary>
        public void RewriteAHT(string ahid)
        {
            string strget = "DELETE FROM AccountHistoryTaxes WHERE AHID = @ahid";
            ExecuteSqlCommand(strget, Param("@ahid", ahid));
        }
        #endregion

        /// <summary>
        /// Reuses SureTaxServiceType to hold exemption rows, with EKey in Key and DescriptionE in
        /// Description. The same int cast rule applies as in GetSTServices.
        /// </summary>
        public void GetSTExemptions(out List<SureTaxServiceType> stExemp)
        {
            stExemp = new List<SureTaxServiceType>();
            var service = new SureTaxServiceType();
            string strset = "SELECT ID, EKey, DescriptionE FROM SureTaxExemptions";

            using (SqlConnection conn = new SqlConnection(ConnectionString))
            {

                conn.Open();
                SqlDataReader reader = new SqlCommand(strset, conn).ExecuteReader();
                if (reader.HasRows)
                {
                    while (reader.Read())
                    {
                        service = new SureTaxServiceType();
                        service.ID = (int)reader.GetValue(0);
                        service.Key = reader.GetValue(1).ToString();
                        service.Description = reader.GetValue(2).ToString();

                        stExemp.Add(service);
                    }
                }
                reader.Close();
            }
        }

        /// <summary>
        /// Maps subscriber ID to last name. Last names can repeat here, but a repeated ID makes Add
        /// throw.
        /// </summary>
        public void GetTSAbonents(out Dictionary<int, string> tsAb)
        {
            tsAb = new Dictionary<int, string>();
            string strset = "SELECT ID, LastName FROM Abonents";

            using (SqlConnection conn = new SqlConnection(ConnectionString))
            {

                conn.Open();
                SqlDataReader reader = new SqlCommand(strset, conn).ExecuteReader();
                if (reader.HasRows)
                {
                    while (reader.Read())
                    {
                        tsAb.Add((int)reader.GetValue(0), reader.GetValue(1).ToString());
                    }
                }
                reader.Close();
            }
        }

        public void AddExemption(string key, string descript)
        {
            string cmd = "INSERT INTO SureTaxExemptions(EKey,DescriptionE) values (@key,@descript)";
            ExecuteSqlCommand(cmd, Param("@key", key), Param("@descript", descript));
        }

        /// <summary>
        /// Deletes every row of SureTaxExemptions. Existing rows in SureTaxExemptionsLink are not
        /// touched by this statement.
        /// </summary>
        public void ClearSTExemptions()
        {
            string cmd = "DELETE SureTaxExemptions";
            ExecuteSqlCommand(cmd);

        }
        /// <summary>
        /// Links a subscriber, found by last name, to an exemption, found by key prefix. If several
        /// subscribers share the last name, the ID from the last row read is used.
        /// </summary>
        public void LinkExemption(string Abonent, string Exemption)
        {
            string abid = "";
            string exid = "";
            string strget;


            strget = "SELECT ID FROM Abonents WHERE LastName=@lastName";

            using (SqlConnection conn = new SqlConnection(ConnectionString))
            {
                conn.Open();
                SqlDataReader reader = CreateCommand(strget, conn, Param("@lastName", Abonent)).ExecuteReader();
                if (reader.HasRows)
                {
                    while (reader.Read())
                    {
                        abid = reader.GetValue(0).ToString();
                    }
                }
                reader.Close();

                strget = "SELECT ID FROM SureTaxExemptions WHERE EKey= @key";

                // Only the first two characters of Exemption are matched against EKey; a shorter
                // string makes Substring throw ArgumentOutOfRangeException.
                reader = CreateCommand(strget, conn, Param("@key", Exemption.Substring(0, 2))).ExecuteReader();
                if (reader.HasRows)
                {
                    while (reader.Read())
                    {
                        exid = reader.GetValue(0).ToString();
                    }
                }
                reader.Close();
            }

            // Unlike LinkServices, the duplicate check covers the exact subscriber and exemption
            // pair, so one subscriber can hold several exemptions.
            if (abid == "" || exid == "" || IsExemptionExist(abid, exid) == "true")
                return;

            strget = "INSERT INTO SureTaxExemptionsLink(ExemptionID,AbonentID) values (@exid,@abid)";
            ExecuteSqlCommand(strget, Param("@exid", exid), Param("@abid", abid));
        }

        /// <summary>
        /// The parameter order is subscriber ID first, then exemption ID, which is the reverse of
        /// DeleteExemption.
        /// </summary>
        public string IsExemptionExist(string AbonentID, string ExemptionID)
        {
            string strValue = "";
            string strget = "IF EXISTS(select * FROM SureTaxExemptionsLink where ExemptionID = @exid AND AbonentID= @abid) SELECT 'true'";

            using (SqlConnection conn = new SqlConnection(ConnectionString))
            {
                conn.Open();
                SqlDataReader reader = CreateCommand(strget, conn, Param("@exid", ExemptionID), Param("@abid", AbonentID)).ExecuteReader();
                if (reader.HasRows)
                {
                    while (reader.Read())
                    {
                        strValue = reader.GetValue(0).ToString();
                    }
                }
                reader.Close();
            }

            return strValue;
        }
        /// <summary>
        /// Takes the exemption ID first and the subscriber ID second, and deletes only that link
        /// row.
        /// </summary>
        public void DeleteExemption(string EID, string AID)
        {
            var delquery = "DELETE FROM SureTaxExemptionsLink where ExemptionID = @exid AND AbonentID = @abid";
            ExecuteSqlCommand(delquery, Param("@exid", EID), Param("@abid", AID));

        }
        /// <summary>
        /// Same pattern as GetLinks, reading the viExempLinks view.
        /// </summary>
        public DataSet GetExemptions()
        {
            using (SqlConnection conn = new SqlConnection(ConnectionString))
            {
                string strset = "SELECT * FROM viExempLinks";
                conn.Open();
                adapter = new SqlDataAdapter(strset, conn);
                DataSet ds = new DataSet();
                adapter.Fill(ds);
                return ds;

            }
        }

        /// <summary>
        /// Returns the exemption keys linked to one subscriber ID, in reader order, or an empty
        /// list if there are none.
        /// </summary>
        public List<string> GetExemptionsById(string id)
        {
            List<string> strings = new List<string>();
            var command = "SELECT ekey FROM suretaxexemptions INNER JOIN suretaxexemptionslink "
                        + "ON suretaxexemptions.id = exemptionid WHERE AbonentID = @id";
            using (SqlConnection conn = new SqlConnection(ConnectionString))
            {
                conn.Open();
                SqlDataReader reader = CreateCommand(command, conn, Param("@id", id)).ExecuteReader();
                if (reader.HasRows)
                {
                    while (reader.Read())
                    {
                        strings.Add(reader.GetValue(0).ToString());
                    }
                }
                reader.Close();
            }
            return strings;
        }

        #region

        /// <summary>
        /// Flattens each row into four entries in column order: BUnit, Client, Validation, Hlink.
        /// With one row, the values sit at indices 0 to 3, and further rows append more groups of
        /// four.
        /// </summary>
        public void GetCredentials(out List<string> credentials)
        {
            credentials = new List<string>();

            string strget = "SELECT BUnit, Client, Validation, Hlink FROM dbo.SureTaxCredentials";

            using (SqlConnection conn = new SqlConnection(ConnectionString))
            {
                conn.Open();
                SqlDataReader reader = new SqlCommand(strget, conn).ExecuteReader();
                if (reader.HasRows)
                {
                    while (reader.Read())
                    {
                        credentials.Add(reader.GetValue(0).ToString());
                        credentials.Add(reader.GetValue(1).ToString());
                        credentials.Add(reader.GetValue(2).ToString());
                        credentials.Add(reader.GetValue(3).ToString());
                    }
                }
                reader.Close();
            }
        }

        /// <summary>
        /// Updates only the row with ID 1. If that row is missing, nothing changes and no error is
        /// raised.
        /// </summary>
        public void SetCredentials(string unit, string client, string valid, string link)
        {
            string strget = "Update dbo.SureTaxCredentials SET BUnit=@unit,Client=@client,Validation=@valid, Hlink=@link WHERE ID=1";
            ExecuteSqlCommand(strget, Param("@unit", unit), Param("@client", client), Param("@valid", valid), Param("@link", link));
        }

        /// <summary>
        /// Runs the same insert as AddSTService, but with the description first and the code second
        /// in its parameter list.
        /// </summary>
        public void InsertNewSureTaxCode(string Description, string Code)
        {
            string cmd = "insert SureTaxServices(TaxKey, DescriptionT) values(@code, @descript)";
            ExecuteSqlCommand(cmd, Param("@code", Code), Param("@descript", Description));
        }

        #endregion
    }
}
