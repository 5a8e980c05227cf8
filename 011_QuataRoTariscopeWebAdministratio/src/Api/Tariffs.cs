/*
 * Describes one tariff with its rounding, connection cost, minimum cost and account settings, plus
 * the stages and time modifiers tied to its TarifSettingID. GetTariffsList calls the stored
 * procedure ab_mc_tarifdetails with plan, rate and provider filters and maps each result row. For
 * every row it then loads stages through TariffStages and modifiers through TariffModifiers before
 * adding the tariff. These nested loads run while the procedure's reader is still open, and
 * TariffStages opens its own connection for each call.
 */
using QuataRo.Tariscope.WebAdministration.Settings;
using System;
using System.Collections.Generic;

namespace QuataRo.Tariscope.WebAdministration.Models.Api
{
    public class Tariffs
    {
        public int id { get; set; }
        public int parametersid { get; set; }
        public int planid { get; set; }
        public DateTime activedate { get; set; }
        public int currencyid { get; set; }
        public decimal value { get; set; }
        public int roundto { get; set; }
        public int freeseconds { get; set; }
        public int substractseconds { get; set; }
        public int roundcostto { get; set; }
        public decimal connectionCostBefore { get; set; }
        public decimal connectionCostAfter { get; set; }
        public decimal connectionCostBound { get; set; }
        public bool rounddurationdown { get; set; }
        public bool roundcostdown { get; set; }
        public bool roundfirstminute { get; set; }
        public bool noaccount { get; set; }
        public string accountdescription { get; set; }
        public bool accountdns { get; set; }
        public int minimumduration { get; set; }
        public int stages { get; set; }
        public decimal minimumcost { get; set; }
        public string name { get; set; }
        public int providerid { get; set; }
        public List<TariffStages> tariffStages { get; set; }
        public List<TariffModifiers> tariffModifiers { get; set; }

        /// <summary>
        /// Null filters are passed through as they are. Any failure is logged and rethrown.
        /// </summary>
        public List<Tariffs> GetTariffsList(int? providerid, int? planid, int? rateid)
        {
            // The first row's values go into this instance. A new one is created at the end of
            // each loop pass, so list entries never share an object.
            Tariffs tariffs = new Tariffs();
            List<Tariffs> tariffsList = new List<Tariffs>();
            try
            {
                using (var conn = TariscopeSettings.Connection.GetConnection())
                {
                    // The true argument marks the command as a stored procedure. The parameters
                    // below are assigned by name rather than added, so the command returned here
                    // must already contain @planeid, @id, @providerid and @showalldates.
                    var command = MSSQL.NewCommand(conn, "[ab_mc_tarifdetails]", true);
                    command.Parameters["@planeid"].Value = planid;
                    command.Parameters["@id"].Value = rateid;
                    command.Parameters["@providerid"].Value = providerid;
                    // showalldates is fixed at 0 on every call, whatever filters are given.
                    command.Parameters["@showalldates"].Value = 0;
                    using (var reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            tariffs.id = (int)reader["ID"];
                            tariffs.providerid = (int)reader["ProviderID"];
                            // A (string) cast throws on DBNull, so a NULL in Name or
                            // AccountsDescription aborts the whole read through the catch.
                            tariffs.name = (string)reader["Name"];
                            tariffs.parametersid = (int)reader["TarifSettingID"];
                            tariffs.planid = (int)reader["PlaneID"];
                            // Convert.ToDateTime accepts any date-compatible value here, unlike
                            // the direct casts around it, which need exact types.
                            tariffs.activedate = Convert.ToDateTime(reader["RecDate"]);
                            tariffs.currencyid = (int)reader["CurrencyID"];
                            tariffs.value = (decimal)reader["Tarif"];
                            // Convert.ToInt16 accepts only -32768..32767. A larger value throws,
                            // which ends the read with an error.
                            tariffs.roundto = Convert.ToInt16(reader["RoundTo"]);
                            tariffs.freeseconds = (int)reader["FreeSeconds"];
                            tariffs.substractseconds = (int)reader["SubstractSeconds"];
                            // The same Int16 range limit applies to RoundCostTo and to Stages
                            // below.
                            tariffs.roundcostto = Convert.ToInt16(reader["RoundCostTo"]);
                            tariffs.connectionCostBefore = (decimal)reader["ConnectionCostBefore"];
                            tariffs.connectionCostAfter = (decimal)reader["ConnectionCostAfter"];
                            tariffs.connectionCostBound = (decimal)reader["ConnectionCostBound"];
                            tariffs.rounddurationdown = (bool)reader["RoundDurationDown"];
                            tariffs.roundcostdown = (bool)reader["RoundCostDown"];
                            tariffs.roundfirstminute = (bool)reader["RoundFirstMinute"];
                            tariffs.noaccount = (bool)reader["NoAccounts"];
                            tariffs.accountdescription = (string)reader["AccountsDescription"];
                            tariffs.accountdns = (bool)reader["AccountsDNs"];
                            tariffs.minimumduration = (int)reader["MinimumDuration"];
                            tariffs.stages = Convert.ToInt16(reader["Stages"]);
                            tariffs.minimumcost = (decimal)reader["MinimumCost"];
                            // Stages and modifiers are looked up by the setting ID in
                            // parametersid, not by the tariff's own id.
                            tariffs.tariffStages = new TariffStages().GetTariffStagesList(tariffs.parametersid);
                            tariffs.tariffModifiers = new TariffModifiers().GetTariffModifiersList(tariffs.parametersid);
                            // The tariff is added first and the reference replaced after it; in
                            // the reverse order the list would receive a blank object and lose the
                            // filled one.
                            tariffsList.Add(tariffs);
                            tariffs = new Tariffs();
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // The full exception text is logged, and the bare throw keeps the original stack
                // trace for callers.
                Logger.Error("The next error occurred: " + ex);
                throw;
            }
            return tariffsList;
        }
    }
}
