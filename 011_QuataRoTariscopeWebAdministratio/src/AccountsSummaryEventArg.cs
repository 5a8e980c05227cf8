/*
 * Event data giving the abonent being summarized and the total count. Both values are fixed in the
 * constructor, abonent id first and total second, and are read through two getters.
 */
using System;

namespace QuataRo.Tariscope.WebAdministration.Models
{
    public class AccountsSummaryEventArg : EventArgs
    {
        private readonly int Total;
        private readonly int AbonentID;
        public AccountsSummaryEventArg(int AbonentID,int Total)
        {
            this.AbonentID = AbonentID;
            this.Total=Total;
        }
        public int GetAbonentNumber() { return AbonentID; }
        public int GetTotalAbonents() { return Total; }
    }
}
