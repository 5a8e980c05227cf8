/*
 * Handles one queued restrict or unrestrict request for a subscriber. It loads the credit record
 * and the subscriber, then moves a NotRestricted credit to QueueRestrict or a Restricted one to
 * QueueUnrestrict. It then queues the configured set-COS script with the subscriber's COS value.
 * The script's callback passes its result through StatusAfterScript and writes that final status
 * on a fresh connection, so the database holds the queued status until the script has run.
 */
using Microsoft.Data.SqlClient;
using QuataRo.Shared.Extensions;
using QuataRo.Tariscope;
using QuataRo.Tariscope.Common;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Observer.Scripting;
using QuataRo.Tariscope.WebAdministration.Observer.Scripting.Models;
using QuataRo.Tariscope.WebAdministration.Observer.Services;
using System.Linq;

namespace QuataRo.Tariscope.WebAdministration.Observer.Controllers
{
    class LineLimitingController
    {
        private readonly ObserverConfiguration _configuration;
        private readonly ObserverService _observer;

        public LineLimitingController(ObserverConfiguration configuration, ObserverService observer)
        {
            _configuration = configuration;
            _observer = observer;
        }

        /// <summary>
        /// itm.ObjectId identifies the credit record, and the subscriber is reached through that
        /// record's AbonentID. cn serves only the synchronous part; the caller disposes it once
        /// this returns.
        /// </summary>
        public void ProcessLimitingLine(SqlConnection cn, LimitingQueueItem itm)
        {
            var AbonentCreditItem = AbonentCredits.Instance(cn).Details(itm.ObjectId);
            var AbonentItem = Abonents.Instance(cn).Details(AbonentCreditItem.AbonentID);

            // Stays NotRestricted when the item is not a subscriber type, or when the current
            // status does not allow the requested move, such as a restrict request for a credit
            // already in QueueRestrict. The script is still queued then, and StatusAfterScript
            // writes NotRestricted.
            RestrictStatus action = RestrictStatus.NotRestricted;

            Logger.Debug("Need to restrict/unrestrict subscriber: {0}", AbonentItem.ID);

            if (itm.RestrictType == RestrictQueueItemType.RestrictSubscriber)
            {
                if (AbonentCreditItem.RestrictStatus == RestrictStatus.NotRestricted)
                {
                    Logger.Info($"Subscriber {AbonentItem.ID}:{AbonentItem.AbonentName} has reached limits.");
                    // The queued status is written at once, before the script runs; the callback
                    // later overwrites it with the final status.
                    Limiting.Instance(cn).SetAbonentRestrictionStatus(
                                                        AbonentItem.ID,
                                                        AbonentCreditItem.CategoryID,
                                                        RestrictStatus.QueueRestrict);

                    action = RestrictStatus.QueueRestrict;
                }
            }
            else if (itm.RestrictType == RestrictQueueItemType.UnrestrictSubscriber)
            {
                // Only a Restricted credit is queued for unrestriction; a credit in a queued
                // status is left as it is.
                if (AbonentCreditItem.RestrictStatus == RestrictStatus.Restricted)
                {
                    Logger.Info($"Subscriber {AbonentItem.ID}:{AbonentItem.AbonentName} queued to unrestrict.");
                    Limiting.Instance(cn).SetAbonentRestrictionStatus(
                                                        AbonentItem.ID,
                                                        AbonentCreditItem.CategoryID,
                                                        RestrictStatus.QueueUnrestrict);

                    action = RestrictStatus.QueueUnrestrict;
                }
            }

            // get restrict limits from abonent
            AbonentLimitingInfo info = (new Limiting(cn)).GetAbonentLimitingInfo(AbonentItem.ID, _configuration.EquipmentId);

            // The script and the callback share this object, so the callback reads Result from it
            // after the script has run; ActionType carries the transition chosen above.
            SubscriberLimitingActionParameters actionParameters = new SubscriberLimitingActionParameters
            {
                CosValue = info.CosValue,
                Abonent = AbonentItem,
                PbxId = _configuration.EquipmentId,
                Credit = AbonentCreditItem,
                ActionType = action,
            };

            // now exec set subscriber cos
            _configuration.SetSubscriberCosAction.QueueScript((o) =>
                {
                    // Example: QueueRestrict with a failed result gives NotRestricted, so the
                    // subscriber returns to the status it had before the request.
                    RestrictStatus resultLimitStatus = StatusAfterScript(actionParameters.Result, actionParameters.ActionType);

                    // Opens a new connection because the callback runs after the script, and by
                    // then the caller may already have disposed cn.
                    MSSQL.GetNewConnection(_observer.ConnectionString).Using(cn2 =>
                    {
                        Limiting.Instance(cn2).SetAbonentRestrictionStatus(AbonentItem.ID, AbonentCreditItem.CategoryID, resultLimitStatus);
                    });
                }, actionParameters);
        }

        /// <summary>
        /// Maps the script's outcome and the requested action to the status stored once the script
        /// has run: a successful script stores the status it was queued for, a failed one the status
        /// before it; an action other than a queued one stores unrestricted.
        /// </summary>
        internal static RestrictStatus StatusAfterScript(MediationActionResult result, RestrictStatus action)
        {
            RestrictStatus resultLimitStatus = RestrictStatus.NotRestricted;

            if (result != MediationActionResult.Success &&
                action == RestrictStatus.QueueRestrict)
            {
                resultLimitStatus = RestrictStatus.NotRestricted;
            }
            else if (result != MediationActionResult.Success &&
                    action == RestrictStatus.QueueUnrestrict)
            {
                resultLimitStatus = RestrictStatus.Restricted;
            }
            else if (action == RestrictStatus.QueueRestrict)
            {
                resultLimitStatus = RestrictStatus.Restricted;
            }
            else if (action == RestrictStatus.QueueUnrestrict)
            {
                resultLimitStatus = RestrictStatus.NotRestricted;
            }
            return resultLimitStatus;
        }
    }
}
