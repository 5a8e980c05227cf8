/*
 * Wraps one DatabaseContext, built from a fraud profile's connection settings, to read and rebuild
 * per-abonent analytic data, look up calls and create in-app notifications. All data methods take
 * one static lock, so calls from every instance run one at a time. CreateAnalyzationData rebuilds
 * the stored data by clearing it, then loading and saving rows for each abonent id.
 */
using QuataRo.Fraud.Connector;
using QuataRo.Fraud.Models;
using QuataRo.Fraud.Models.Enums;
using System;
using System.Collections.Generic;

namespace QuataRo.Fraud.Engine.Managers
{
    public class AnalyzationDataManager : IDisposable
    {
        /// <summary>
        /// Static, so the lock is shared by all instances rather than held per context.
        /// </summary>
        private static readonly object LockObj = new object();
        private readonly DatabaseContext context;

        public AnalyzationDataManager(FraudProfile Settings) => 
            context = new DatabaseContext(Settings.GetConnectionSettings());

        public bool IsExistAnalyzationData()
        {
            lock (LockObj)
                return context.GetManager().IsDataExists();
        }

        public bool TryFindUser(long CallId, out int AbonentId)
        {
            lock (LockObj)
            {
                var abonent = context.GetManager().GetAbonentId(CallId);
                // Only a positive id counts as found; zero or a negative result returns false with
                // AbonentId set to 0.
                if (abonent > 0)
                {
                    AbonentId = abonent;
                    return true;
                }
                AbonentId = 0;
                return false;
            }
        }

        public Call GetCall(long CallId)
        {
            lock (LockObj)
                return context.GetLoader().GetCall(CallId);
        }

        public List<AnalyticData> GetData(int AbonentId)
        {
            lock (LockObj)
                return context.GetManager().Load(AbonentId);
        }

        public void UpdateDestination(AnalyticData data)
        {
            lock (LockObj)
                context.GetManager().Save(data);
        }

        public void CreateAnalyzationData(DateTime From, DateTime To, AnalyzationPeriod Period, string AdditionalCodes)
        {
            lock (LockObj)
            {
                // The clear and every per-abonent save run under one lock hold, so other locked
                // calls wait until the whole rebuild finishes.
                context.GetManager().Clear();
                var abonents = context.GetManager().LoadAbonentIds();
                foreach (var abonent in abonents)
                {
                    var items = context.GetLoader().Load(abonent, From, To, Period, AdditionalCodes);
                    context.GetManager().Save(items);
                }
            }
        }

        /// <summary>
        /// Unlike the data methods, no lock is taken here.
        /// </summary>
        public void GenerateInAppNotification(NotificationModel model)
        {
            // Pattern-change notifications are always created; other types are skipped when one
            // already exists for the same abonent and DID.
            if (model.Type == NotificationType.ChangeOfCallingPattern)
            {
                context.GetNotificator().CreateNotification(model);
            }
            else
            {
                if (!context.GetNotificator().IsExist(model.AbonentID, model.DID))
                    context.GetNotificator().CreateNotification(model);
            }
        }

        public void Dispose()
        {
            context?.Dispose();
        }
    }
}
