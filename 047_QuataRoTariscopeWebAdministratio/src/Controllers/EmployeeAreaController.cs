using Microsoft.AspNetCore.Identity;
using Microsoft.AspNetCore.Mvc;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Controllers.Base;
using QuataRo.Tariscope.WebAdministration.Database.Context;
using QuataRo.Tariscope.WebAdministration.Filters;
using QuataRo.Tariscope.WebAdministration.Helpers;
using QuataRo.Tariscope.WebAdministration.Managers;
using QuataRo.Tariscope.WebAdministration.Resources;
using System;
using System.Collections.Generic;
using System.Threading.Tasks;

namespace QuataRo.Tariscope.WebAdministration.Controllers
{
    /// <summary>
    /// Controller responsible for the employee's area work.
    /// </summary>
    public class EmployeeAreaController : BaseEmployeeController
    {
        /// <summary>
        /// Instance of singleton object which provide WorkOrder management functionality.
        /// </summary>
        private readonly WorkOrdersManager workOrdersManager;



        /// <summary>
        /// Instance of singleton object which provide user management functionality.
        /// </summary>
        private readonly UserManager<TariscopeUser> userManager;



        /// <summary>
        /// Initialize a new EmployeeController.
        /// </summary>
        /// <param name="workOrdersManager">Singleton instance of WorkOrdersManager which provide WorkOrder management functionality.</param>
        /// <param name="userManager">Singleton instance of UserManager which provide user management functionality.</param>
        public EmployeeAreaController(WorkOrdersManager workOrdersManager, UserManager<TariscopeUser> userManager)
        {
            this.workOrdersManager = workOrdersManager;
            this.userManager = userManager;
        }



        /// <summary>
        /// Presents the main page of employee area.
        /// </summary>
        /// <returns>Partial view with main page of employee area.</returns>
        [Route("EmployeeArea")]
        public IActionResult Index()
        {
            return View();
        }



        /// <summary>
        /// Loads orders by specified filter.
        /// </summary>
        /// <param name="From">Start date of the object creation time range.</param>
        /// <param name="To">End date of the object creation time range.</param>
        /// <param name="FromEnabled">Filtering object by creation time range begin enabled.</param>
        /// <param name="ToEnabled">Filtering object by creation time range end enabled.</param>
        /// <param name="New">Filtering object by state "New" enabled.</param>
        /// <param name="InAction">Filtering object by state "InAction" enabled.</param>
        /// <param name="Canceled">Filtering object by state "Canceled" enabled.</param>
        /// <param name="Completed">Filtering object by state "Completed" enabled.</param>
        /// <returns>Partial view with filtered orders.</returns>
        [Route("EmployeeArea/Load")]
        public IActionResult Load(string From, string To, bool FromEnabled, bool ToEnabled, bool New, bool InAction, bool Canceled, bool Completed)
        {
            DateTime.TryParse(From, out DateTime startdate);
            DateTime.TryParse(To, out DateTime enddate);


            List<OrderStateEnum> states = new List<OrderStateEnum>();

            if (New)
                states.Add(OrderStateEnum.NewOrder);

            if (InAction)
                states.Add(OrderStateEnum.InAction);

            if (Canceled)
                states.Add(OrderStateEnum.Canceled);

            if (Completed)
                states.Add(OrderStateEnum.Completed);

            List<WorkOrder> orders = workOrdersManager.Sort(workOrdersManager.Filter(workOrdersManager.Load(), "", FromEnabled ? startdate : null, ToEnabled ? enddate : null, states.ToArray()));

            string userId = userManager.GetUserId(User);

            List<WorkOrder> result = new List<WorkOrder>();

            foreach (WorkOrder order in orders)
            {
                List<string> orderpersons = workOrdersManager.GetOrderPersons(order.ID, true);
                
                if(orderpersons.Contains(userId))
                    result.Add(order);
            }

            return PartialView("OrdersTable", result);
        }



        /// <summary>
        /// Loads order details.
        /// </summary>
        /// <returns>Partial view with order details.</returns>
        [Route("EmployeeArea/Details/{ID:int}")]
        public async Task<IActionResult> Details(int ID)
        {
            List<string> orderpersons = workOrdersManager.GetOrderPersons(ID, true);

            string userId = userManager.GetUserId(User);

            if (!orderpersons.Contains(userId))
                return NotFound();

            WorkOrder order = workOrdersManager.GetWorkOrder(ID);

            ViewBag.Performers = await userManager.GetNames(workOrdersManager.GetOrderPersons(ID, false));

            string linked = workOrdersManager.GetAbonents(ID);

            if (string.IsNullOrWhiteSpace(linked) == false)
                ViewBag.Linked = $"{Resource.Subscribers}: {linked}";
            else
            {
                linked = workOrdersManager.GetDepartments(ID);
                ViewBag.Linked = string.IsNullOrWhiteSpace(linked) ?
                    Resource.NoLinked : $"{Resource.JobReportSource}: {linked}";
            }

            return PartialView("OrderDetails", order);
        }



        /// <summary>
        /// Changes order status from "New" to "InWork".
        /// </summary>
        /// <param name="ID">Work order ID.</param>
        /// <returns>Json result of the operation.</returns>
        [Route("EmployeeArea/Take/{ID:int}")]
        [HttpPost]
        public async Task<IActionResult> TakeOrder(int ID)
        {
            WorkOrder order = workOrdersManager.GetWorkOrder(ID);

            List<string> orderpersons = workOrdersManager.GetOrderPersons(ID, true);

            string userId = userManager.GetUserId(User);

            if (!orderpersons.Contains(userId))
                return Json(new Tuple<bool, string>(false, Resource.WrongWorkOrderPerformer));

            if (order.State == OrderStateEnum.NewOrder)
            {
                order.State = OrderStateEnum.InAction;
                order.StartWork = DateTime.Now;

                workOrdersManager.SaveOrder(order);

                await workOrdersManager.Notify((await userManager.FindByIdAsync(order.OrderIssuerId) as TariscopeUser).Email, ID);

                LogHelper.WriteStatus(User, this, $"The work order (id: {ID}) has been accepted for work.");

                return Json(new Tuple<bool, string>(true, Resource.WorkOrderTaken));
            }

            return Json(new Tuple<bool, string>(false, Resource.WorkOrderCanTakeOnlyNew));
        }



        /// <summary>
        /// Changes order status from "InWork" to "Complete".
        /// </summary>
        /// <param name="ID">Work order ID.</param>
        /// <param name="Commentary">Work order commentary.</param>
        /// <returns>Json result of the operation.</returns>
        [Route("EmployeeArea/Complete/{ID:int}")]
        [HttpPost]
        public async Task<IActionResult> CompleteOrder(int ID, string Commentary)
        {
            WorkOrder order = workOrdersManager.GetWorkOrder(ID);

            List<string> orderpersons = workOrdersManager.GetOrderPersons(ID, true);

            string userId = userManager.GetUserId(User);

            if (!orderpersons.Contains(userId))
                return Json(new Tuple<bool, string>(false, Resource.WrongWorkOrderPerformerComplete));

            if (order.State == OrderStateEnum.InAction)
            {
                workOrdersManager.CompleteOrder(order, Commentary ?? "");

                workOrdersManager.ProcessEndAction(order.ID);

                await workOrdersManager.Notify((await userManager.FindByIdAsync(order.OrderIssuerId) as TariscopeUser).Email, ID);

                LogHelper.WriteStatus(User, this, $"The work order (id: {ID}) has been completed.");

                return Json(new Tuple<bool, string>(true, Resource.WorkOrderCompleted));
            }

            return Json(new Tuple<bool, string>(false, Resource.WorkOrderCanTakeOnlyInAction));
        }
    }
}
