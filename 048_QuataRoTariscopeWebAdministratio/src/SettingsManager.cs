/*
 * Reads and writes three rows of the SETTINGS table, keyed UPDATEDEBITS, TARIFF and
 * AUTOASSIGNEDACCOUNTID, with each method opening its own connection.
 */
using QuataRo.Tariscope.WebAdministration.Settings;
using System.Collections.Generic;
using System.Linq;
using System.Text;
namespace QuataRo.Tariscope.WebAdministration.Managers
{
    public static class SettingsManager
    {
        public static void ChangeSettings(int valueDebits, int valueTariff, bool valueAuotAssign)
        {

            using (var cn = TariscopeSettings.Connection.GetConnection())
            {
                MSSQL.NewQuery(cn,
                    $"UPDATE SETTINGS SET Value = {valueDebits} WHERE [Key] = 'UPDATEDEBITS'").ExecuteNonQuery();
                MSSQL.NewQuery(cn,
                     $"UPDATE SETTINGS SET Value = {valueTariff} WHERE [Key] = 'TARIFF'").ExecuteNonQuery();
                // The bool is written as its .NET text, 'True' or 'False', inside quotes.
                MSSQL.NewQuery(cn,
                     $"UPDATE SETTINGS SET Value = '{valueAuotAssign}' WHERE [Key] = 'AUTOASSIGNEDACCOUNTID'").ExecuteNonQuery();
            }
        }
        public static List<string> Get()
        {
            using (var cn = TariscopeSettings.Connection.GetConnection())
            {
                var res = MSSQL.NewQuery(cn,
                    "select Value from Settings WHERE [Key] = 'UPDATEDEBITS' or [Key] = 'TARIFF' or [Key] = 'AUTOASSIGNEDACCOUNTID'").ExecuteReader();
                List<string> output = new List<string>();
                using (res)
                {
                    while (res.Read())
                    {
                        // The query has no ORDER BY, so a value's position in the list does not
                        // reliably tell which key it belongs to. A missing key simply shortens the
                        // list.
                        output.Add(res.GetString(0));
                    }
                }
                return output;
            }
        }
    }
}
