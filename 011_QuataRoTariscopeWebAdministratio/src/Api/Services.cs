/*
 * Lists every service with its current fee, taken from its newest ServicesHistory row, as Services
 * objects. GetServiseList runs one fixed query, copies each row into a new instance and logs and
 * rethrows any failure. The property defaults only matter for instances built elsewhere, since the
 * reader overwrites all nineteen properties for each row.
 */
using System;
using System.Collections.Generic;
using QuataRo.Tariscope.WebAdministration.Settings;
using Microsoft.Data.SqlClient;

namespace QuataRo.Tariscope.WebAdministration.Models.Api
{
    public class Services
    {
        public int id { get; set; }
        public string name { get; set; } = string.Empty;
        public decimal value { get; set; }
        /// <summary>
        /// Holds the FromDate of the history row whose fee is in value.
        /// </summary>
        public DateTime sdate { get; set; } = DateTime.MinValue;
        public int currencyId { get; set; }
        public int period { get; set; }
        /// <summary>
        /// Filled from the MultiplyDNs column.
        /// </summary>
        public bool multipleDNs { get; set; }
        public int tariffId { get; set; }
        public string code { get; set; } = string.Empty;
        public string description { get; set; } = string.Empty;
        public bool Active { get; set; } = true;
        public bool alignToPeriod { get; set; }
        public bool assumeMonthFee { get; set; }
        public bool noNegativeCharge { get; set; }
        public bool respectDamages { get; set; }
        public bool requireDN { get; set; }
        public bool postPaid { get; set; }
        public int periodEvery { get; set; }
        public bool useDateModifiers { get; set; }

        public List<Services> GetServiseList()
        {
            Services service = new();
            List<Services> servicelist = new();
            // The derived table keeps, for each ServiceID, only the history rows whose FromDate
            // equals that service's MAX(FromDate). For example, a service with an older fee row
            // and a newer one yields only the newer fee and its date. Two rows sharing the newest
            // FromDate make the service appear twice. The inner join drops services with no
            // history. Results are ordered by ServiceID.
            string query = "SELECT S.ID AS SID, Name, Code, SHH.FeeAmount AS SValue, SHH.FromDate AS SDate, CurrencyID, Period, MultiplyDNs, TarifID, Description, AlignToPeriod, AssumeMonthFee, NoNegativeCharge, RespectDamages, RequireDN, PostPaid, Active, PeriodEvery, UseDateModifiers FROM Services AS S JOIN (SELECT ServiceID, FeeAmount, FromDate FROM ServicesHistory AS SH1 WHERE FromDate = (SELECT MAX(FromDate) FROM ServicesHistory AS SH2 WHERE SH1.ServiceID = SH2.ServiceID)) AS SHH ON SHH.ServiceID = S.ID ORDER BY ServiceID";

            try
            {
                using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
                {
                    using (SqlDataReader reader = MSSQL.NewQuery(connection, query).ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            service.id = (int)reader["SID"];
                            service.name = (string)reader["Name"];
                            service.value = (decimal)reader["SValue"];
                            service.code = (string)reader["Code"];
                            service.sdate = (DateTime)reader["SDate"];
                            service.currencyId = (int)reader["CurrencyID"];
                            service.period = (int)reader["Period"];
                            // Every bit column must be non-null to unbox as bool, and Description
                            // must be non-null to cast as string.
                            service.multipleDNs = (bool)reader["MultiplyDNs"];
                            service.tariffId = (int)reader["TarifID"];
                            service.description = (string)reader["Description"];
                            service.alignToPeriod = (bool)reader["AlignToPeriod"];
                            service.assumeMonthFee = (bool)reader["AssumeMonthFee"];
                            service.noNegativeCharge = (bool)reader["NoNegativeCharge"];
                            service.respectDamages = (bool)reader["RespectDamages"];
                            service.requireDN = (bool)reader["RequireDN"];
                            service.postPaid = (bool)reader["PostPaid"];
                            service.Active = (bool)reader["Active"];
                            service.periodEvery = (int)reader["PeriodEvery"];
                            service.useDateModifiers = (bool)reader["UseDateModifiers"];
                            servicelist.Add(service);
                            service = new Services();
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Logger.Error("The next error occurred: "+ex);
                throw;
            }
            return servicelist;
        }
    }
}
