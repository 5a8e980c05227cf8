/*
 * Holds one abonent-month of features for the prediction model, as float fields bound to ML.NET
 * columns 0 to 23 through LoadColumn. The loader sets the charges directly, then passes each
 * service row to SetServices and each call row to SetCalls, which route values into category
 * fields. Only the fields marked VisibleField, columns 0 to 21, reach the CSV; MonthCharge_Full
 * and MonthCharge_Single stay out. The header and row text are both built from LoadFields, so
 * names and values come from the same field list.
 */
using Microsoft.ML.Data;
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
    public class PredictionInputData : IInputData
    {
        [LoadColumn(0), VisibleField]
        public float ServiceCount_Auto;

        [LoadColumn(1), VisibleField]
        public float ServiceCount_Other;

        [LoadColumn(2), VisibleField]
        public float ServiceAmount_Auto;

        [LoadColumn(3), VisibleField]
        public float ServiceAmount_Other;

        [LoadColumn(4), VisibleField]
        public float ServiceCost_Other;

        [LoadColumn(5), VisibleField]
        public float ActiveNumbers;

        [LoadColumn(6), VisibleField]
        public float CallsCost_Internal;

        [LoadColumn(7), VisibleField]
        public float CallsCost_Incoming;

        [LoadColumn(8), VisibleField]
        public float CallsCost_Local;

        [LoadColumn(9), VisibleField]
        public float CallsCost_National;

        [LoadColumn(10), VisibleField]
        public float CallsCost_International;

        [LoadColumn(11), VisibleField]
        public float CallsCost_Mobile;

        [LoadColumn(12), VisibleField]
        public float CallsCost_Other;

        [LoadColumn(13), VisibleField]
        public float CallsSec_Internal;

        [LoadColumn(14), VisibleField]
        public float CallsSec_Incoming;

        [LoadColumn(15), VisibleField]
        public float CallsSec_Local;

        [LoadColumn(16), VisibleField]
        public float CallsSec_National;

        [LoadColumn(17), VisibleField]
        public float CallsSec_International;

        [LoadColumn(18), VisibleField]
        public float CallsSec_Mobile;

        [LoadColumn(19), VisibleField]
        public float CallsSec_Other;

        [LoadColumn(20), VisibleField]
        public float MonthCharge;

        [LoadColumn(21), VisibleField]
        public float AbonentID;

        /// <summary>
        /// Has no VisibleField, so it is not exported to CSV; it is kept so that MonthCharge can be
        /// derived as full minus single.
        /// </summary>
        [LoadColumn(22)]
        public float MonthCharge_Full;

        [LoadColumn(23)]
        public float MonthCharge_Single;

        public void SetServices(ServicesResponse response)
        {
            if (response != null)
            {
                // Rows with a negative Period go to the Auto fields; all others, including Period
                // 0, fill the Other fields, which is the only branch that records ServiceCost.
                // Each call overwrites, so only the last row per branch survives.
                if (response.Period < 0)
                {
                    ServiceCount_Auto = response.Count;
                    ServiceAmount_Auto = response.Amount;
                }
                else
                {
                    ServiceCount_Other = response.Count;
                    ServiceCost_Other = response.ServiceCost;
                    ServiceAmount_Other = response.Amount;
                }
            }
        }

        public void SetCalls(CallsPredictionResponse response)
        {
            if (response != null)
            {
                // CallType values 1 to 6 map to the Internal, Incoming, Local, National,
                // International and Mobile fields; any other value lands in Other. Seconds are
                // divided by 1000, so 4500 seconds is stored as 4.5, while Cost is stored
                // unchanged.
                switch (response.CallType)
                {
                    case 1:
                        CallsCost_Internal = response.Cost;
                        CallsSec_Internal = response.Seconds.ToThousandth();
                        break;

                    case 2:
                        CallsCost_Incoming = response.Cost;
                        CallsSec_Incoming = response.Seconds.ToThousandth();
                        break;

                    case 3:
                        CallsCost_Local = response.Cost;
                        CallsSec_Local = response.Seconds.ToThousandth();
                        break;

                    case 4:
                        CallsCost_National = response.Cost;
                        CallsSec_National = response.Seconds.ToThousandth();
                        break;

                    case 5:
                        CallsCost_International = response.Cost;
                        CallsSec_International = response.Seconds.ToThousandth();
                        break;

                    case 6:
                        CallsCost_Mobile = response.Cost;
                        CallsSec_Mobile = response.Seconds.ToThousandth();
                        break;

                    default:
                        CallsCost_Other = response.Cost;
                        CallsSec_Other = response.Seconds.ToThousandth();
                        break;
                }
            }
        }

        public string GetCSVRow(string Delimiter)
        {
            List<string> data = new();

            IEnumerable<FieldInfo> fields = LoadFields();

            foreach (FieldInfo field in fields)
            {
                // Every visible field is declared float, so the cast holds; values print with four
                // decimals in invariant culture.
                data.Add(((float)field.GetValue(this)).ToInvariantString());
            }

            return string.Join(Delimiter, data);
        }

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

        public List<string> GetFields(string Excluded = "")
        {
            // A blank or whitespace Excluded returns every visible name; otherwise the one
            // matching name is dropped, so GetFields("AbonentID") returns 21 of the 22 names. A
            // name that matches no field removes nothing.
            return string.IsNullOrWhiteSpace(Excluded) ? LoadFields().Select(i => i.Name).ToList() : LoadFields().Where(i => !string.IsNullOrEmpty(Excluded) && i.Name != Excluded).Select(i => i.Name).ToList();
        }

        private IEnumerable<FieldInfo> LoadFields()
        {
            // Picks public fields that carry VisibleField directly; this same list drives the
            // header, the rows and GetFields.
            return typeof(PredictionInputData).GetFields().Where(prop => prop.IsDefined(typeof(VisibleFieldAttribute), false));
        }
    }
}
