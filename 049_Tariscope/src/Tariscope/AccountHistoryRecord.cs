/*
 * Read-only record of one subscriber's use of one service over a date span, holding its charge and
 * the amount used. AccountHistoryRecordTable builds these from the account-record procedure's
 * outputs and caches them. Every value is set once by the constructor and exposed only through
 * getters.
 */
using System;

namespace Tariscope
{
    public class AccountHistoryRecord
    {
        #region [ Property ] --------------------------------
        public int Id
        {
            get
            {
                return id;
            }
        }
        public int AbonentID
        {
            get
            {
                return abonentID;
            }
        }
        public int ServiceID
        {
            get
            {
                return serviceID;
            }
        }
        public decimal Charge
        {
            get
            {
                return charge;
            }
        }
        public DateTime FromDate
        {
            get
            {
                return fromDate;
            }
        }
        public DateTime ToDate
        {
            get
            {
                return toDate;
            }
        }
        public ulong ServiceUsedAmount
        {
            get
            {
                return serviceUsedAmount;
            }
        }
        #endregion
        #region [ Private Fields ]
        
        private int id;
        private int abonentID;
        private int serviceID;
        private decimal charge;
        private DateTime fromDate;
        private DateTime toDate;
        /// <summary>
        /// The amount is unsigned; the table converts the procedure's traffic output with
        /// Convert.ToUInt64, which throws OverflowException on a negative value.
        /// </summary>
        private ulong serviceUsedAmount;
        #endregion

        #region [ методы ]
        //конструкторы объектов класса
        public AccountHistoryRecord(int Id, int abId, int serviceId, decimal charg, DateTime from, DateTime to, ulong usedTraffic)
        {
            id = Id;
            abonentID = abId;
            serviceID = serviceId;
            charge = charg;
            fromDate = from;
            toDate = to;
            serviceUsedAmount = usedTraffic;
        } 
        #endregion
    }
}
