/*
 * Drains the equipment's limiting queue and dispatches each item by type. Subscriber and line
 * items go to LineLimitingController and department items to GroupLimitingController, each on its
 * own connection. UnrestrictRestrictedEntities first clears debits and queues an unrestrict item
 * for every limited subscriber and department on the equipment's node, then drains the queue.
 * IncrementActionPeriod moves a date forward by whole periods until it is no longer in the past.
 */
using Microsoft.Data.SqlClient;
using QuataRo.Tariscope;
using QuataRo.Tariscope.Common;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Observer.Services;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net.NetworkInformation;

namespace QuataRo.Tariscope.WebAdministration.Observer.Controllers
{
    class RestrictionController
    {
        private readonly ObserverConfiguration _configuration;
        private readonly ObserverService _observer;

        public RestrictionController(ObserverConfiguration configuration, ObserverService observer)
        {
            _configuration = configuration;
            _observer = observer;
        }

        /// <summary>
        /// The queue is read on one connection that is closed before dispatch, and each handler
        /// gets a separate connection that is disposed when it returns. Any exception is logged and
        /// ends the pass, leaving the remaining items unprocessed in this call. Item types not
        /// listed are skipped.
        /// </summary>
        public void ProcessQueuedActions()
        {
            try
            {
                List<LimitingQueueItem> limitingQueue;
                using (SqlConnection cn = MSSQL.GetNewConnection(_observer.ConnectionString))
                {
                    limitingQueue = Limiting.Instance(cn).GetLimitingQueue(_configuration.EquipmentId);

                    if (limitingQueue.Any())
                    {
                        Logger.Debug("Limiting queue count: {0}", limitingQueue.Count);
                    }
                }
                foreach (LimitingQueueItem item in limitingQueue)
                {
                    switch (item.RestrictType)
                    {
                        // Line items go to the same handler as subscriber items. That handler
                        // changes status only for the subscriber types, so line items reach the
                        // script with action NotRestricted.
                        case RestrictQueueItemType.UnrestrictLine:
                        case RestrictQueueItemType.RestrictLine:
                            {
                                var lineLimiting = new LineLimitingController(_configuration, _observer);
                                using (SqlConnection cn = MSSQL.GetNewConnection(_observer.ConnectionString))
                                {
                                    lineLimiting.ProcessLimitingLine(cn, item);
                                }
                                break;
                            }
                        case RestrictQueueItemType.RestrictSubscriber:
                        case RestrictQueueItemType.UnrestrictSubscriber:
                            {
                                var abonentLimiting = new LineLimitingController(_configuration, _observer);

                                using (SqlConnection cn = MSSQL.GetNewConnection(_observer.ConnectionString))
                                {
                                    abonentLimiting.ProcessLimitingLine(cn, item);
                                }

                                break;
                            }
                        case RestrictQueueItemType.RestrictDepartment:
                        case RestrictQueueItemType.UnrestrictDepartment:
                            {
                                var groupLimiting = new GroupLimitingController(_configuration, _observer);

                                using (SqlConnection cn = MSSQL.GetNewConnection(_observer.ConnectionString))
                                {
                                    groupLimiting.ProcessLimitingGroup(cn, item);
                                }
                                break;
                            }
                        default:
                            break;
                    }

                }
            }
            catch (Exception e)
            {
                Logger.Exception(e);
            }
        }

        /// <summary>
        /// Queueing must come first so that the drain below picks up the new unrestrict items. If
        /// queueing throws, the exception leaves this method and nothing is drained.
        /// </summary>
        public void UnrestrictRestrictedEntities()
        {
            Logger.Status("Auto-connect subscribers started, new autoconnect {0}", _configuration.NextSubscribersAutoConnect);
            QueueUnrestrictActions();

            // process actions
            ProcessQueuedActions();
        }

        /// <summary>
        /// Debits are cleared before the limited lists are loaded. Each limited subscriber and each
        /// limited department then gets one unrestrict item queued for this equipment, all on one
        /// connection.
        /// </summary>
        private void QueueUnrestrictActions()
        {
            try
            {
                using (SqlConnection cn = MSSQL.GetNewConnection(_observer.ConnectionString))
                {
                    Limiting limiting = Limiting.Instance(cn);
                    var PBXItem = PBXs.Instance(cn).Details(_configuration.EquipmentId);

                    int nodeId = PBXItem.NodeID;

                    limiting.ClearAllDebits(_configuration.EquipmentId);

                    // load limited
                    List<RestrictedObject> restrictedSubscribers = limiting.LoadLimitedSubscribers(nodeId, false).ToList();

                    foreach (var actionSubscr in restrictedSubscribers)
                    {
                        limiting.AddQueue(_configuration.EquipmentId, actionSubscr.ID, RestrictQueueItemType.UnrestrictSubscriber);
                    }

                    // load limited
                    List<RestrictedObject> restrictedGroups = limiting.LoadLimitedDepartments(nodeId, false).ToList();

                    foreach (var action in restrictedGroups)
                    {
                        limiting.AddQueue(_configuration.EquipmentId, action.ID, RestrictQueueItemType.UnrestrictDepartment);
                    }
                }
            }
            catch
            {
                // Rethrows unchanged, so the caller gets the original exception and stack trace.
                throw;
            }
        }

        /// <summary>
        /// Returns the first date at or after now that is reached by stepping whole periods,
        /// keeping the time of day. A date not earlier than now comes back unchanged. Example: a
        /// date 2.5 days in the past with EveryDay gains 3 days and lands half a day ahead.
        /// </summary>
        public static DateTime IncrementActionPeriod(DateTime DateToIncrement, AutoCreatePeriod IncrementPeriod)
        {
            while (DateToIncrement < DateTime.Now)
                switch (IncrementPeriod)
                {
                    case AutoCreatePeriod.EveryDay:
                        DateToIncrement = DateToIncrement.AddDays(1);
                        break;
                    case AutoCreatePeriod.EveryMonth:
                        // AddMonths clamps to the month's last day, so a start on day 31 that
                        // steps through a 30-day month stays on day 30 for all later steps.
                        DateToIncrement = DateToIncrement.AddMonths(1);
                        break;
                    case AutoCreatePeriod.EveryWeek:
                        DateToIncrement = DateToIncrement.AddDays(7);
                        break;
                    case AutoCreatePeriod.EveryYear:
                        DateToIncrement = DateToIncrement.AddYears(1);
                        break;
                    // Any other period value steps monthly.
                    default:
                        DateToIncrement = DateToIncrement.AddMonths(1);
                        break;
                }

            return DateToIncrement;
        }
    }
}
