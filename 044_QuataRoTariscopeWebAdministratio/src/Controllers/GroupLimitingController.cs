/*
 * Handles one department limiting queue item by loading the department's credit record. When the
 * item asks to restrict a department that is not restricted, or to unrestrict one that is
 * restricted, the record is set to a queued state. The department-restriction script is then
 * queued with the credit and the chosen action. After it runs, the callback maps its result
 * through LineLimitingController.StatusAfterScript and stores the final status on a fresh
 * connection.
 */
using Microsoft.Data.SqlClient;
using QuataRo.Shared.Extensions;
using QuataRo.Tariscope;
using QuataRo.Tariscope.Common;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Observer.Scripting;
using QuataRo.Tariscope.WebAdministration.Observer.Scripting.Models;
using QuataRo.Tariscope.WebAdministration.Observer.Services;

namespace QuataRo.Tariscope.WebAdministration.Observer.Controllers
{
    /// <summary>
    /// Handles one queued spending-limit item for a department, as the subscriber items are
    /// handled: the department's credit record moves into a waiting state and the
    /// department-restriction script is queued; its callback stores the final status.
    /// </summary>
    class GroupLimitingController
    {
        private readonly ObserverConfiguration _configuration;
        private readonly ObserverService _observer;

        public GroupLimitingController(ObserverConfiguration configuration, ObserverService observer)
        {
            _configuration = configuration;
            _observer = observer;
        }

        public void ProcessLimitingGroup(SqlConnection cn, LimitingQueueItem itm)
        {
            // The queue item's ObjectId is read as a department credit ID.
            var credit = DepartmentCredits.Instance(cn).Details(itm.ObjectId);

            // This stays NotRestricted when the item type matches neither branch or the record is
            // not in the expected state, for example RestrictDepartment on a department that is
            // already Restricted. The script is still queued, with NotRestricted as its action.
            RestrictStatus action = RestrictStatus.NotRestricted;

            Logger.Debug("Need to restrict/unrestrict department: {0}", credit.DepartmentID);

            if (itm.RestrictType == RestrictQueueItemType.RestrictDepartment)
            {
                if (credit.RestrictStatus == RestrictStatus.NotRestricted)
                {
                    Logger.Info($"Department {credit.DepartmentID} has reached limits.");
                    // QueueRestrict marks the record as waiting for the script; the callback
                    // overwrites it with the final status.
                    Limiting.Instance(cn).SetDepartmentRestrictionStatus(credit.DepartmentID, credit.CategoryID, RestrictStatus.QueueRestrict);
                    action = RestrictStatus.QueueRestrict;
                }
            }
            else if (itm.RestrictType == RestrictQueueItemType.UnrestrictDepartment)
            {
                if (credit.RestrictStatus == RestrictStatus.Restricted)
                {
                    Logger.Info($"Department {credit.DepartmentID} queued to unrestrict.");
                    Limiting.Instance(cn).SetDepartmentRestrictionStatus(credit.DepartmentID, credit.CategoryID, RestrictStatus.QueueUnrestrict);
                    action = RestrictStatus.QueueUnrestrict;
                }
            }

            // The callback closes over this object, so it reads the Result the script wrote into
            // this same instance.
            var actionParameters = new DepartmentLimitingActionParameters
            {
                DepartmentId = credit.DepartmentID,
                PbxId = _configuration.EquipmentId,
                Credit = credit,
                ActionType = action,
            };

            // The status stored after the script follows the subscriber controller's mapping.
            _configuration.DepartmentRestrictionChangedAction.QueueScript((o) =>
                {
                    RestrictStatus resultLimitStatus = LineLimitingController.StatusAfterScript(actionParameters.Result, actionParameters.ActionType);

                    // The callback runs on the script worker thread, possibly after this method
                    // has returned, so it opens its own connection instead of reusing cn.
                    MSSQL.GetNewConnection(_observer.ConnectionString).Using(cn2 =>
                    {
                        Limiting.Instance(cn2).SetDepartmentRestrictionStatus(credit.DepartmentID, credit.CategoryID, resultLimitStatus);
                    });
                }, actionParameters);
        }
    }
}
