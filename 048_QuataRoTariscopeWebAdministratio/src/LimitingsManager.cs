/*
 * Passes abonent restriction changes and debit clearing to the data layer's Limiting class. Each
 * call opens its own connection, which is disposed when the call ends.
 */
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Settings;

namespace QuataRo.Tariscope.WebAdministration.Managers
{
    public class LimitingsManager
    {
        public static void SetAbonentRestrictionStatus(AbonentCredit abonentCredit)
        {
			// A category of 0 is sent as null, so zero never reaches Limiting as a category id.
			if (abonentCredit.CategoryID == 0)
				abonentCredit.CategoryID = null;

            using (var conn = TariscopeSettings.Connection.GetConnection())
            {
               var limiting= new Limiting(conn);
                limiting.SetAbonentRestrictionStatus(abonentCredit.AbonentID, abonentCredit.CategoryID,
                    abonentCredit.RestrictStatus);
            }
        }

        public static void ClearAbonentDebit( int id)
        {
            using (var conn = TariscopeSettings.Connection.GetConnection())
            {
                var limiting = new Limiting(conn);
                limiting.ClearAbonentDebit(id);
            }
        }
    }
}
