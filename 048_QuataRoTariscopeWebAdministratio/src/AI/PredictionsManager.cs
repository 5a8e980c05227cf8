/*
 * Supplies the list of abonents whose real payment differs from the predicted one, with searching,
 * sorting and removal for display. The data comes from PredictionPayments, which is given a fresh
 * connection from TariscopeSettings on each call. Sorting relies on SortColumnName and IsAsc,
 * which are kept by the CookieBase parent; that parent is created here with the name
 * PredictionPayments.
 */
using QuataRo.Tariscope.WebAdministration.AI.Engine.DAL;
using QuataRo.Tariscope.WebAdministration.Settings;
using System;
using System.Collections.Generic;
using System.Linq;

namespace QuataRo.Tariscope.WebAdministration.Managers.AI
{
    public class PredictionsManager : CookieBase<AbnormalAbonent>
    {
        #region Constructors

        public PredictionsManager() : base("PredictionPayments") { }

        #endregion

        #region Methods

        public DateTime? GetLastReportDate()
        {
            return PredictionPayments.Instance(TariscopeSettings.Connection.GetConnection()).GetReportDate();
        }

        public List<AbnormalAbonent> GetAbnormalAbonents()
        {
            return PredictionPayments.Instance(TariscopeSettings.Connection.GetConnection()).GetAbnormalAbonents();
        }

        #endregion

        #region Overrided Methods

        public override void InitColumns()
        {
            // No columns are defined, so the column dictionary starts empty.
            Columns = new Dictionary<string, bool>();
        }

        /// <summary>
        /// FullName is matched case-insensitively, and the ID is matched as a plain substring of
        /// its digits, so "12" matches IDs 12, 312 and 1205. A blank or whitespace-only term
        /// returns the given list itself, not a copy.
        /// </summary>
        public List<AbnormalAbonent> Search(List<AbnormalAbonent> list, string Search)
        {
            if (string.IsNullOrWhiteSpace(Search))
                return list;

            var result = new List<AbnormalAbonent>();
            Search = Search.ToLower();
            foreach (var item in list)
            {
                if (item.ID.ToString().Contains(Search) || 
                    item.FullName.ToLower().Contains(Search))
                {
                    result.Add(item);
                }
            }
            return result;
        }

        /// <summary>
        /// Returns a new ordered list for the four known column names. Any other column name
        /// returns the input list unchanged.
        /// </summary>
        public override List<AbnormalAbonent> Sort(List<AbnormalAbonent> list)
        {
            switch (this.SortColumnName)
            {
                case "FullName":
                    {
                        if (IsAsc)
                            return list.OrderBy(item => item.FullName).ToList();
                        else
                            return list.OrderByDescending(item => item.FullName).ToList();
                    }
                case "PredictedPayment":
                    {
                        if (IsAsc)
                            return list.OrderBy(item => item.PredictedPayment).ToList();
                        else
                            return list.OrderByDescending(item => item.PredictedPayment).ToList();
                    }
                case "RealPayment":
                    {
                        if (IsAsc)
                            return list.OrderBy(item => item.RealPayment).ToList();
                        else
                            return list.OrderByDescending(item => item.RealPayment).ToList();
                    }
                case "Deviation":
                    {
                        if (IsAsc)
                            return list.OrderBy(item => item.Deviation).ToList();
                        else
                            return list.OrderByDescending(item => item.Deviation).ToList();
                    }
                default: return list;
            }
        }

        /// <summary>
        /// A positive Id removes that one abnormal record. Zero or any negative value removes all
        /// of them.
        /// </summary>
        public void RemoveAbnormal(int Id)
        {
            if (Id > 0)
                PredictionPayments.Instance(TariscopeSettings.Connection.GetConnection()).RemoveAbnormal(Id);
            else
                PredictionPayments.Instance(TariscopeSettings.Connection.GetConnection()).RemoveAllAbnormal();
        }

        #endregion
    }
}
