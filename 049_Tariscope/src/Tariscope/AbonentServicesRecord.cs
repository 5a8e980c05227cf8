/*
 * Holds one row of an abonent's service assignment as an immutable value. The constructor copies
 * its eight arguments into private fields in the same order, and each property only returns its
 * field, so nothing changes after construction. A row carries the abonent and service IDs, the
 * interval FromDate to ToDate, a description, a DN ID and an amount.
 */
using System;
using System.Data.SqlClient;

namespace Tariscope
{
    /// <summary>
    /// класс, описывающий данные из таблицы услуг абонентов (ab_accounts_abonentservices)
    /// </summary>
    public class AbonentServicesRecord
    {
        public int ID
        {
            get { return id; }
        }
        public int AbonentID
        {
            get { return abonentID; }
        }
        public int ServiceID
        {
            get { return serviceID; }
        }
        public DateTime FromDate
        {
            get { return fromDate; }
        }
        public DateTime ToDate
        {
            get { return toDate; }
        }
        public string Description
        {
            get { return description; }
        }
        public int DNID
        {
            get { return dnid; }
        }
        public decimal Amount
        {
            get { return amount; }
        }

        #region private
        private int id;
        private int abonentID;
        private int serviceID;
        private DateTime fromDate;
        private DateTime toDate;
        private string description;
        private int dnid;
        private decimal amount;
        #endregion

        /// <summary>
        /// No argument is checked here, so a null description and any order of the two dates are
        /// stored as given.
        /// </summary>
        public AbonentServicesRecord(int Id, int abonID, int servID, DateTime from, DateTime to, string descr, int dnID, decimal amon)
        {
            this.id = Id;
            this.abonentID = abonID;
            this.serviceID = servID;
            this.fromDate = from;
            this.toDate = to;
            this.description = descr;
            this.dnid = dnID;
            this.amount = amon;
        }
    }
}
