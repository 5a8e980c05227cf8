using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using Newtonsoft.Json;
using QuataRo.Tariscope.WebAdministration.SureTax.EventArgs;
using QuataRo.Tariscope.WebAdministration.SureTax.Models;
using TaxRatingService.DbModel;

namespace TaxRatingService.Rating
{
    /// <summary>
    /// Builds one tax rating request for the charges of a month: GetChargedServices sets the
    /// account and the month, Process turns a charge into a line item and AddItem numbers it.
    /// </summary>
    public class RateService
    {
        public event MessageEventHandler OnMessage;

        private readonly DBModel db = new DBModel();
        private readonly List<SureTaxItem> items = new List<SureTaxItem>();
        private string businessUnit, clientNumber, validationKey;
        private DateTime month;

        public RateService()
        {
            db.OnMessage += (sender, e) => OnMessage?.Invoke(this, e);
        }

        public List<AccHistoryModel> GetChargedServices(bool recharge, DateTime month, string businessUnit, string clientNumber, string validationKey)
        {
            this.month = month;
            this.businessUnit = businessUnit;
            this.clientNumber = clientNumber;
            this.validationKey = validationKey;
            return db.GetChargedServices(recharge, month);
        }

        /// <summary>
        /// Returns null when the subscriber has no number of the billed type, since the tax service
        /// places a charge by its number.
        /// </summary>
        public SureTaxItem Process(AccHistoryModel row, DateTime month)
        {
            var number = db.GetDNs(row.AbonentID);
            if (string.IsNullOrWhiteSpace(number))
                return null;
            var item = new SureTaxItem
            {
                OrigNumber = number,
                TermNumber = number,
                BillToNumber = number,
                TransDate = month.ToString("MM/dd/yyyy", CultureInfo.InvariantCulture),
                Revenue = row.Charge,
                Units = db.GetServiceQuantity(row),
                TransTypeCode = db.GetKey(row.ServiceID),
                TaxExemptionCodeList = db.GetExemptionsById(row.AbonentID),
            };
            SetZipCode(item, db.GetAddr(row.AbonentID).ZipCode);
            return item;
        }

        /// <summary>
        /// A ZIP+4 code such as "12345-6789" is split into its two parts.
        /// </summary>
        public static void SetZipCode(SureTaxItem item, string zip)
        {
            var parts = (zip ?? string.Empty).Trim().Split('-');
            item.Zipcode = parts[0].Trim();
            item.Plus4 = parts.Length > 1 ? parts[1].Trim() : string.Empty;
        }

        public void AddItem(SureTaxItem item, int lineNumber)
        {
            item.LineNumber = lineNumber.ToString(CultureInfo.InvariantCulture);
            items.Add(item);
        }

        /// <summary>
        /// The request as JSON: account, data month, total revenue and every added item, with the
        /// taxes answered per line item.
        /// </summary>
        public string GetRequest
        {
            get
            {
                return JsonConvert.SerializeObject(new
                {
                    ClientNumber = clientNumber,
                    BusinessUnit = businessUnit,
                    ValidationKey = validationKey,
                    DataYear = month.Year.ToString(CultureInfo.InvariantCulture),
                    DataMonth = month.Month.ToString(CultureInfo.InvariantCulture),
                    TotalRevenue = items.Sum(x => x.Revenue),
                    ReturnFileCode = "0",
                    ClientTracking = string.Empty,
                    ResponseGroup = "03",
                    ResponseType = "D6",
                    ItemList = items,
                });
            }
        }
    }
}
