/*
 * Checks which alerts AnalyzationDataManager.GenerateInAppNotification stores. The manager and its
 * DatabaseContext are made without constructors and linked by setting private fields.
 * Notifications therefore go to an in-memory list, whose IsExist answers from the models already
 * stored.
 */
using QuataRo.Fraud.Connector;
using QuataRo.Fraud.Connector.Interfaces;
using QuataRo.Fraud.Engine.Managers;
using QuataRo.Fraud.Models;
using QuataRo.Fraud.Models.Enums;
using System.Collections.Generic;
using System.Reflection;
using System.Runtime.CompilerServices;
using Xunit;

namespace QuataRo.Fraud.Engine.Managers.Tests
{
    public class AnalyzationDataManagerTests
    {
        /// <summary>In-memory notification store, given to the manager in place of the database one.</summary>
        private class MemoryNotificator : INotificator
        {
            public readonly List<NotificationModel> Created = new List<NotificationModel>();
            public void CreateNotification(NotificationModel model) => Created.Add(model);
            /// <summary>
            /// Matches on abonent and destination only and ignores Type, so any earlier alert for
            /// the pair counts.
            /// </summary>
            public bool IsExist(int AbonentID, int DID) => Created.Exists(x => x.AbonentID == AbonentID && x.DID == DID);
        }

        private static AnalyzationDataManager NewManager(INotificator notificator)
        {
            var context = (DatabaseContext)RuntimeHelpers.GetUninitializedObject(typeof(DatabaseContext));
            typeof(DatabaseContext).GetField("Notificator", BindingFlags.NonPublic | BindingFlags.Instance).SetValue(context, notificator);
            var manager = (AnalyzationDataManager)RuntimeHelpers.GetUninitializedObject(typeof(AnalyzationDataManager));
            // No constructor runs, so no database is opened. The field names must match the
            // private fields exactly, or GetField returns null.
            typeof(AnalyzationDataManager).GetField("context", BindingFlags.NonPublic | BindingFlags.Instance).SetValue(manager, context);
            return manager;
        }

        [Fact]
        public void Alerts_AreRaisedOncePerAbonentAndDestination_ButPatternChangesEveryTime()
        {
            var store = new MemoryNotificator();
            var manager = NewManager(store);

            manager.GenerateInAppNotification(new NotificationModel { Type = NotificationType.FraudCount, AbonentID = 5, DID = 7495 });
            // Not stored: the pair 5/7495 already has a FraudCount, and the store ignores the
            // type. The next call's destination 3 is new, so 2 are stored.
            manager.GenerateInAppNotification(new NotificationModel { Type = NotificationType.FraudDuration, AbonentID = 5, DID = 7495 });
            manager.GenerateInAppNotification(new NotificationModel { Type = NotificationType.FraudCount, AbonentID = 5, DID = 3 });
            Assert.Equal(2, store.Created.Count);

            // Pattern-change alerts are stored even for an existing pair, each adding one, for 4
            // in all.
            manager.GenerateInAppNotification(new NotificationModel { Type = NotificationType.ChangeOfCallingPattern, AbonentID = 5, DID = 7495 });
            manager.GenerateInAppNotification(new NotificationModel { Type = NotificationType.ChangeOfCallingPattern, AbonentID = 5, DID = 7495 });
            Assert.Equal(4, store.Created.Count);
        }
    }
}
