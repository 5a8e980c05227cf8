/*
 * Drives smart grouping of abonents from the web pages. A wizard page offers a default date range
 * and shows the count of saved groups. BeginGroupAll hands the posted range and group count to
 * GroupingManager, and GroupingState exposes that manager's completion, success, percentage and
 * message. GetPlots, SaveGrouping, ClearGrouping and RenameGroup then act through the same
 * manager. The two table actions return partial views of the saved groups and of the abonents in
 * one group. Access needs the adminandai policy plus the provider-only and license overflow
 * filters.
 */
using Microsoft.AspNetCore.Authorization;
using Microsoft.AspNetCore.Mvc;
using QuataRo.Tariscope.WebAdministration.Controllers.Base;
using QuataRo.Tariscope.WebAdministration.Filters;
using QuataRo.Tariscope.WebAdministration.Helpers;
using QuataRo.Tariscope.WebAdministration.Managers.AI;
using System;

namespace QuataRo.Tariscope.WebAdministration.Controllers
{
    /// <summary>
    /// Grouping
    /// </summary>
    [TypeFilter(typeof(LicenseOverflowGlobal))]
    [ServiceFilter(typeof(LicenseProviderOnly))]
    [Authorize(Policy = "adminandai")]
    public class AIGroupingController : BaseManagementController
    {
        private readonly GroupingManager groupingManager;

        public AIGroupingController(GroupingManager groupingManager)
        {
            this.groupingManager = groupingManager;
        }

        /// <summary>
        /// Index
        /// </summary>
        [Route("AI/Groups")]
        [HttpGet]
        public IActionResult Index()
        {
            return View();
        }

        /// <summary>
        /// Wizard
        /// </summary>
        [Route("AI/Groups/Settigns")]
        [HttpGet]
        public IActionResult GroupsWizard()
        {
            // The default range is a twelve-month span that starts thirteen months before now and
            // ends one month before now.
            ViewBag.Begin = DateTime.Now.AddMonths(-13);
            ViewBag.End = DateTime.Now.AddMonths(-1);
            // Only the number of groups already saved reaches the wizard, not the groups
            // themselves.
            ViewBag.Groups = groupingManager.LoadGroups().Count;

            return View();
        }

        /// <summary>
        /// Table with groups
        /// </summary>
        [Route("AI/Groups/Table")]
        [HttpGet]
        public IActionResult GroupsTable()
        {
            return PartialView(groupingManager.LoadGroups());
        }

        /// <summary>
        /// Table with abonents
        /// </summary>
        [Route("AI/Groups/AbonentsTable/{GroupId:int}")]
        [HttpGet]
        public IActionResult AbonentsTable(int GroupId)
        {
            return PartialView(groupingManager.LoadAbonentsForGroup(GroupId));
        }

        /// <summary>
        /// Begin
        /// </summary>
        [Route("AI/Groups/BeginGroupAll")]
        [HttpPost]
        public IActionResult BeginGroupAll()
        {
            // The status entry is written before the form is parsed, so it is logged even if
            // parsing then throws.
            LogHelper.WriteStatus(User, this, $"The beginning of smart grouping");

            // A missing or non-numeric groups value leaves groups at 0 instead of failing. The
            // dates are parsed strictly, so a missing or malformed from or to throws before the
            // manager is called.
            int.TryParse(Request.Form["groups"], out int groups);
            DateTime from = DateTime.Parse(Request.Form["from"]);
            DateTime to = DateTime.Parse(Request.Form["to"]);

            // The reply carries no outcome of the run. Its progress and result are read separately
            // through GroupingState.
            groupingManager.RunGroupingAll(from, to, groups);

            return Json(new
            {
                Success = true
            });
        }

        /// <summary>
        /// State
        /// </summary>
        [Route("AI/Groups/GroupingState")]
        [HttpPost]
        public IActionResult GroupingState()
        {
            return Json(new
            {
                Success = true,
                IsCompleted = groupingManager.IsCompleted,
                IsSuccess = groupingManager.IsSuccess,
                Percentage = groupingManager.Percentage,

                Message = groupingManager.Message,
            });
        }

        /// <summary>
        /// Get plots with groups
        /// </summary>
        [Route("AI/Groups/GetPlots")]
        [HttpPost]
        public IActionResult GetPlots()
        {
            // Success comes from the plot count, so an empty list is reported as Success false
            // together with the empty Result.
            var result = groupingManager.GetPlots();

            return Json(new
            {
                Success = result.Count > 0,

                Result = result
            });
        }

        /// <summary>
        /// Save.
        /// </summary>
        [Route("AI/Groups/SaveGrouping")]
        [HttpPost]
        public IActionResult SaveGrouping()
        {
            LogHelper.WriteStatus(User, this, $"The saving of new grouping");

            // This parsing works the same way as in BeginGroupAll, but SaveGroups takes the group
            // count first and then the dates.
            int.TryParse(Request.Form["groups"], out int groups);
            DateTime to = DateTime.Parse(Request.Form["to"]);
            DateTime from = DateTime.Parse(Request.Form["from"]);

            groupingManager.SaveGroups(groups, from, to);

            return Json(new
            {
                Success = true
            });
        }

        /// <summary>
        /// Clear grouping
        /// </summary>
        [Route("AI/Groups/ClearGrouping")]
        [HttpPost]
        public IActionResult ClearGrouping()
        {
            // Groups are cleared before the log entry is written, so an exception from the manager
            // leaves no log entry.
            groupingManager.ClearGrouping();
            LogHelper.WriteStatus(User, this, $"Smart grouping has cleared.");

            return Json(new
            {
                Success = true
            });
        }

        /// <summary>
        /// Rename group
        /// </summary>
        [Route("AI/Groups/RenameGroup/{Id:int}")]
        [HttpPost]
        public IActionResult RenameGroup(int Id, string Name)
        {
            // The returned id is only used for the fallback label. A blank or whitespace Name is
            // shown as the department resource text followed by #id, so id 7 gives that text with
            // #7.
            int id = groupingManager.RenameGroup(Id, Name);
            LogHelper.WriteStatus(User, this, $"The smart group (id: {Id}) has renamed to '{Name}'");

            return Json(new
            {
                Success = true,
                Text = string.IsNullOrWhiteSpace(Name) ? $"{Resources.Resource.ADDepartment} #{id}" : Name,
            });
        }
    }
}
