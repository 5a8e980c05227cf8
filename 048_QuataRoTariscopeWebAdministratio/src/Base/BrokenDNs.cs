/*
 * Holds one BrokenDNs record: its ID, a DNID, a FromDate to ToDate range and a description. The
 * constructor sets both IDs to 0, both dates to the current local time and the description to an
 * empty string.
 */
using System;
using System.Data.Common;
using Microsoft.Data.SqlClient;
using QuataRo.Tariscope.WebAdministration.Settings;

namespace QuataRo.Tariscope.WebAdministration.Managers.Base
{
    public class BrokenDNs
    {
        #region Properties

        public int ID { get; set; }

        public int DNID { get; set; }

        public DateTime FromDate { get; set; }

        public DateTime ToDate { get; set; }
        
        public string Description { get; set; }

        #endregion

        #region Ctors

        public BrokenDNs()
        {
            this.ID = 0;
            this.DNID = 0;
            this.FromDate = DateTime.Now;
            this.ToDate = DateTime.Now;
            this.Description = "";
        }

        #endregion
    }
}
