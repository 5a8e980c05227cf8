/*
 * Holds the data of one subscriber: its ID, account and personal codes, tax code, department and
 * its name, plan, restriction status, credit and debit amounts, connection, disconnection and
 * contract dates, first number and node. The type has no behaviour beyond its constructor.
 */
using System;
using System.Data.Common;
using Microsoft.Data.SqlClient;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Settings;

namespace QuataRo.Tariscope.WebAdministration.Managers.Base
{
    public class Subscriber
    {
        #region Properties
        public int ID { get; set; }

        public String AccountId { get; set; }

        public Int32 DepartmentID { get; set; }

        public String FullName { get; set; }

        public String Description { get; set; }

        public Int32 AbonentPlaneID { get; set; }

        public Int32 RestrictStatus { get; set; }

        public Decimal Credit { get; set; }

        public Decimal Debit { get; set; }

        public DateTime ConnectDate { get; set; }

        public DateTime DisconnectDate { get; set; }

        public int AbonentType { get; set; }

        public string Code { get; set; }

        public string PersonalCode { get; set; }

	    public string ContractID {get; set; }

	    public DateTime ContractDate {get; set; }

	    public string Information { get; set; }

	    public string TaxCode { get; set; }

	    public string FirstDN { get; set; }

	    public string DepartmentName { get; set; }

	    public int NodeID { get; set; }

		#endregion

        #region ctors

        /// <summary>
        /// The defaults keep every string non-null: strings start empty, and numbers and balances
        /// start at zero. ConnectDate, DisconnectDate and ContractDate start at the current local
        /// time, so an unset date looks the same as one set at the moment the object was created.
        /// </summary>
        public Subscriber()
        {
            ID = 0;
            AccountId = "";
            DepartmentID = 0;
            FullName = "";
            Description = "";
            AbonentPlaneID = 0;
            RestrictStatus = 0;
            Credit = 0.00m;
            Debit = 0.00m;
            ConnectDate = DateTime.Now;
            DisconnectDate = DateTime.Now;
            AbonentType = 0;
            Code = "";
            PersonalCode = "";
	        ContractID = "";
	        ContractDate = DateTime.Now;
	        Information = "";
	        TaxCode = "";
	        FirstDN = "";
	        DepartmentName = "";
	        NodeID = 0;
        }

        #endregion
    }
}
