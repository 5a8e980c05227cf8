/*
 * Turns the tax service's answer into Result objects and writes each rated line back to its
 * history row through DBModel. Parse unwraps the answer, then WriteTaxes collects the header and
 * item messages for the caller. For every tax group whose line number maps to a row, it drops a
 * non-profit subscriber's tax-free entries and then records each remaining tax and their sum.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using QuataRo.Tariscope.WebAdministration.SureTax.EventArgs;
using QuataRo.Tariscope.WebAdministration.SureTax.Models;
using TaxRatingService.DbModel;

namespace TaxRatingService.Rating
{
    /// <summary>
    /// Reads the tax service's answer and stores the taxes of each line on its history row.
    /// </summary>
    public class Response
    {
        public event MessageEventHandler OnMessage;

        private readonly DBModel db = new DBModel();

        public Response()
        {
            // Messages from the database layer are passed on as if this Response raised them, so
            // callers subscribe in one place.
            db.OnMessage += (sender, e) => OnMessage?.Invoke(this, e);
        }

        public class TaxLine
        {
            public string TaxTypeCode { get; set; }
            public string TaxTypeDesc { get; set; }
            public decimal TaxAmount { get; set; }
            public decimal TaxRate { get; set; }
        }

        public class ItemMessage
        {
            public string LineNumber { get; set; }
            public string ResponseCode { get; set; }
            public string Message { get; set; }
        }

        public class TaxGroup
        {
            public string LineNumber { get; set; }
            public List<TaxLine> TaxList { get; set; } = new List<TaxLine>();
        }

        public class Result
        {
            public string Successful { get; set; }
            public string ResponseCode { get; set; }
            public string HeaderMessage { get; set; }
            public List<ItemMessage> ItemMessages { get; set; } = new List<ItemMessage>();
            public List<TaxGroup> GroupList { get; set; } = new List<TaxGroup>();
        }

        /// <summary>
        /// The answer may come wrapped as {"d": "..."} with the result as a JSON string inside.
        /// </summary>
        public static Result Parse(string res)
        {
            var json = JObject.Parse(res);
            // For {"d":"{\"Successful\":\"Y\"}"} the inner string is parsed a second time, while
            // an answer that is already the result object is used as it is.
            if (json["d"] != null && json["d"].Type == JTokenType.String)
                json = JObject.Parse(json["d"].Value<string>());
            // The invariant culture makes numeric strings such as a TaxAmount of "1.25" convert
            // the same way on any machine culture.
            return json.ToObject<Result>(JsonSerializer.Create(new JsonSerializerSettings { Culture = CultureInfo.InvariantCulture }));
        }

        /// <summary>
        /// A non-profit subscriber pays no tax whose description or code is in its tax-free list.
        /// </summary>
        public static bool IsTaxFree(NonProfitAbonent abonent, TaxLine tax)
        {
            if (abonent == null)
                return false;
            // Only the tax description and code are lowercased, so only lowercase entries in
            // TaxeFree can match: "Federal USF" is looked up as "federal usf".
            return abonent.TaxeFree.Contains((tax.TaxTypeDesc ?? string.Empty).ToLower()) ||
                   abonent.TaxeFree.Contains((tax.TaxTypeCode ?? string.Empty).ToLower());
        }

        /// <summary>
        /// KVP maps each line number of the request to its history row ID. Returns how many rows
        /// got their taxes; messages about failed lines are added to moreInfoOnFails.
        /// </summary>
        public int WriteTaxes(string res, Dictionary<int, string> KVP, List<NonProfitAbonent> nonP, ref List<string> moreInfoOnFails)
        {
            var result = Parse(res);
            // A header message is kept only when the answer is not successful and the message is
            // not blank; the header of a "Y" answer is ignored.
            if (result.Successful != "Y" && !string.IsNullOrWhiteSpace(result.HeaderMessage))
            {
                moreInfoOnFails.Add(result.HeaderMessage);
                OnMessage?.Invoke(this, new MessageEventArgs(result.HeaderMessage));
            }

            foreach (var message in result.ItemMessages)
            {
                // A message whose line maps to a row gets that row's info as a prefix, and other
                // messages are added bare; int.Parse throws if the mapped ID is not numeric.
                if (int.TryParse(message.LineNumber, out var line) && KVP.TryGetValue(line, out var row))
                    moreInfoOnFails.Add(db.GetRowInfo(int.Parse(row)) + ": " + message.Message);
                else
                    moreInfoOnFails.Add(message.Message);
            }

            int count = 0;
            foreach (var group in result.GroupList)
            {
                // Groups with an unparseable or unmapped line number are skipped and not counted.
                if (!int.TryParse(group.LineNumber, out var line) || !KVP.TryGetValue(line, out var ahid))
                    continue;
                // This is the first non-profit entry listing the row. Null means no entry lists
                // it, so IsTaxFree keeps every tax.
                var abonent = nonP.FirstOrDefault(x => x.AHIDs.Contains(int.Parse(ahid)));
                var taxes = group.TaxList.Where(x => !IsTaxFree(abonent, x)).ToList();

                // This runs once for each row, before any of the row's taxes are added.
                db.RewriteAHT(ahid);
                foreach (var tax in taxes)
                {
                    // TaxRate is a fraction, and decimal multiplication keeps its scale: 0.0625 ×
                    // 100M gives "6.2500".
                    var percentage = (tax.TaxRate * 100M).ToString(CultureInfo.InvariantCulture);
                    db.AddTax(tax.TaxTypeDesc, tax.TaxTypeCode, percentage);
                    db.AddToTaxHistory(ahid, tax.TaxTypeDesc, percentage, tax.TaxAmount.ToString(CultureInfo.InvariantCulture));
                }
                // Only the kept taxes are summed, so a row whose taxes were all tax-free gets 0
                // and is still counted.
                db.AddToHistory(taxes.Sum(x => x.TaxAmount), ahid);
                count++;
            }
            return count;
        }
    }
}
