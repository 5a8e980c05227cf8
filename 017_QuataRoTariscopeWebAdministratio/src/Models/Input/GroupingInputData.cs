/*
 * Holds one subscriber's summed call and charge figures as float columns that ML.NET loads by
 * position, and writes them out as delimited text. SetCalls runs once per call record and updates
 * a direction counter and the call cost total. GetCSVHeader and GetCSVRow both go through
 * LoadFields, so header names and row values cover the same seven VisibleField fields in the same
 * order. Columns 7 and 8 have no such mark, so they are loaded but never written.
 */
using QuataRo.Tariscope.WebAdministration.AI.Engine.Extensions;
using QuataRo.Tariscope.WebAdministration.AI.Engine.Helpers;
using QuataRo.Tariscope.WebAdministration.AI.Engine.Interfaces;
using QuataRo.Tariscope.WebAdministration.AI.Engine.Models.Responses;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Text;

namespace QuataRo.Tariscope.WebAdministration.AI.Engine.Models.Input
{
    public class GroupingInputData : IInputData
    {
        [VisibleField]
        [Microsoft.ML.Data.LoadColumn(0)]
        public float PaidInCalls;

        [VisibleField]
        [Microsoft.ML.Data.LoadColumn(1)]
        public float PaidOutCalls;

        [VisibleField]
        [Microsoft.ML.Data.LoadColumn(2)]
        public float PaidOtherCalls;

        [VisibleField]
        [Microsoft.ML.Data.LoadColumn(3)]
        public float PaymentForCalls;

        [VisibleField]
        [Microsoft.ML.Data.LoadColumn(4)]
        public float PaymentForServices;

        [VisibleField]
        [Microsoft.ML.Data.LoadColumn(5)]
        public float MonthCharge;

        [VisibleField]
        [Microsoft.ML.Data.LoadColumn(6)]
        public float AbonentID;

        [Microsoft.ML.Data.LoadColumn(7)]
        public float MonthCharge_Full;

        [Microsoft.ML.Data.LoadColumn(8)]
        public float MonthCharge_Single;

        public void SetCalls(CallsGroupingResponse response)
        {
            if (response == null) return;
            // Direction 2 counts as in, 3 as out, and any other value as other. For example, a
            // record with direction 3 and cost 1.5 adds 1 to PaidOutCalls and 1.5 to
            // PaymentForCalls.
            switch (response.CallDirection)
            {
                case 2: PaidInCalls += 1; break;
                case 3: PaidOutCalls += 1; break;
                default: PaidOtherCalls += 1; break;
            }

            // The cost is added to PaymentForCalls whatever the direction.
            PaymentForCalls += response.Cost;
        }

        public string GetCSVHeader(string Delimiter)
        {
            StringBuilder builer = new StringBuilder();

            foreach (var field in GetFields())
            {
                // Each name, the last one included, is followed by the delimiter.
                builer.Append(field + Delimiter);
            }

            return builer.ToString();
        }

        public string GetCSVRow(string Delimiter)
        {
            List<string> list = new List<string>();
            foreach (var field in LoadFields())
                list.Add(((float)field.GetValue(this)).ToInvariantString());

            // string.Join puts the delimiter only between values, and each value is formatted with
            // ToInvariantString.
            return string.Join(Delimiter, list);
        }

        public List<string> GetFields(string Excluded = "")
        {
            // A null, empty or whitespace name returns every visible field. Any other name drops
            // only the field whose name matches it exactly, and drops nothing if none matches.
            if (string.IsNullOrWhiteSpace(Excluded))
            {
                return LoadFields().Select(i => i.Name).ToList();
            }
            return LoadFields().Where(i => !string.IsNullOrEmpty(Excluded) && i.Name != Excluded).Select(i => i.Name).ToList();
        }

        private IEnumerable<FieldInfo> LoadFields()
        {
            // Only public fields of this exact type that carry VisibleField are returned.
            return typeof(GroupingInputData).GetFields().Where(prop => prop.IsDefined(typeof(VisibleFieldAttribute), false));
        }
    }
}
