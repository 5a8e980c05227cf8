/*
 * Holds the deserialized list of rate items and looks one up by numeric or letter code. The first
 * match wins, and 0 stands for a missing code.
 */
using System.Collections.Generic;
using System.Linq;

namespace QuataRo.Tariscope.WebAdministrator.Exchange.Models {
    public class Response : List<ResponseItem> {
        public decimal GetRate(int Code) {
            ResponseItem MainItem = this.FirstOrDefault(x => x.CodeISO == Code);
            if (MainItem != null) {
                return MainItem.Rate;
            }
            return 0;
        }
        public decimal GetRate(string Code) {
            ResponseItem MainItem = this.FirstOrDefault(x => x.Code == Code);
            if (MainItem != null) {
                return MainItem.Rate;
            }
            return 0;
        }
    }
}
