using System.Collections.Generic;

namespace TaxRatingService.Rating
{
    /// <summary>
    /// One line item of a tax rating request, in the field names of the tax service's JSON API.
    /// </summary>
    public class SureTaxItem
    {
        public string LineNumber { get; set; }
        public string InvoiceNumber { get; set; }
        public string CustomerNumber { get; set; }
        public string OrigNumber { get; set; }
        public string TermNumber { get; set; }
        public string BillToNumber { get; set; }
        public string Zipcode { get; set; }
        public string Plus4 { get; set; }
        public string TransDate { get; set; }
        public double Revenue { get; set; }
        public int Units { get; set; }
        public string UnitType { get; set; } = "00";
        public int Seconds { get; set; }
        public string TaxIncludedCode { get; set; } = "0";
        public string TaxSitusRule { get; set; } = "05";
        public string TransTypeCode { get; set; }
        public string SalesTypeCode { get; set; } = "R";
        public string RegulatoryCode { get; set; } = "03";
        public List<string> TaxExemptionCodeList { get; set; } = new List<string>();

        /// <summary>
        /// Each subscriber is billed on its own invoice, so both numbers are the subscriber ID.
        /// </summary>
        public void SetInvoiceAndCustomerNumber(string AbonentID)
        {
            InvoiceNumber = AbonentID;
            CustomerNumber = AbonentID;
        }
    }
}
