/*
 * Holds one interval's record for a silence-cycle model, bound to ML.NET columns 0 to 7 through
 * LoadColumn. Only the five VisibleField fields, IntervalNum through MaxSilence, are written to
 * CSV. Year, Month and Day have columns but no marker, so they stay out of both header and rows.
 * The header and row both read LoadFields, so they list the same fields.
 */
using Microsoft.ML.Data;
using QuataRo.Tariscope.WebAdministration.AI.Engine.Extensions;
using QuataRo.Tariscope.WebAdministration.AI.Engine.Helpers;
using QuataRo.Tariscope.WebAdministration.AI.Engine.Interfaces;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Text;

namespace QuataRo.Tariscope.WebAdministration.AI.Engine.Models.Input
{
    public class SilenceCycleInputData : IInputData
    {
        [LoadColumn(0), VisibleField]
        public float IntervalNum;

        [LoadColumn(1), VisibleField]
        public float IsDayOff;

        [LoadColumn(2), VisibleField]
        public float IsHolliday;

        [LoadColumn(3), VisibleField]
        public float IsBusines;

        [LoadColumn(4), VisibleField]
        public float MaxSilence;

        [LoadColumn(5)]
        public float Year;

        [LoadColumn(6)]
        public float Month;

        [LoadColumn(7)]
        public float Day;

        public string GetCSVHeader(string Delimiter)
        {
            StringBuilder sb = new();

            List<string> fields = GetFields();

            foreach (string field in fields)
            {
                _ = sb.Append(field + Delimiter);
            }

            return sb.ToString();
        }

        public string GetCSVRow(string Delimiter)
        {
            List<string> data = new();

            IEnumerable<FieldInfo> fields = LoadFields();

            foreach (FieldInfo field in fields)
            {
                // All visible fields are floats, formatted with four decimals in invariant
                // culture.
                data.Add(((float)field.GetValue(this)).ToInvariantString());
            }

            return string.Join(Delimiter, data);
        }

        public List<string> GetFields(string Excluded = "")
        {
            // A blank Excluded yields all five names; passing "MaxSilence" leaves four.
            return string.IsNullOrWhiteSpace(Excluded) ? LoadFields().Select(i => i.Name).ToList() : LoadFields().Where(i => !string.IsNullOrEmpty(Excluded) && i.Name != Excluded).Select(i => i.Name).ToList();
        }

        private IEnumerable<FieldInfo> LoadFields()
        {
            return typeof(SilenceCycleInputData).GetFields().Where(prop => prop.IsDefined(typeof(VisibleFieldAttribute), false));
        }
    }
}
