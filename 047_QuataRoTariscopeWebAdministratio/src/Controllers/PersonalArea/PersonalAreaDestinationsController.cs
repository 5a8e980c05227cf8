/*
 * Serves the personal-area destinations pages and hands all data and sort state to the injected
 * TelephoneCodesManager. Index and Tree render views. Table, GetRows and GetChilds return rows,
 * either as a partial view or as JSON, from a query the manager builds out of culture, search
 * text, paging and provider. Every action except GetChilds calls ReadCookies on the manager before
 * it reads the manager's sort properties or loads rows.
 */
using Microsoft.AspNetCore.Mvc;
using Microsoft.Data.SqlClient;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Helpers;
using QuataRo.Tariscope.WebAdministration.Managers;
using System.Collections.Generic;

namespace QuataRo.Tariscope.WebAdministration.Controllers.PersonalArea
{
    using QuataRo.Tariscope.WebAdministration.Controllers.Base;
    using Microsoft.AspNetCore.Http;

    public class PersonalAreaDestinationsController : BasePersonalAreaController
    {
        /// <summary>
        /// Holds the sort properties and the query building that the actions in this controller
        /// use.
        /// </summary>
        private readonly TelephoneCodesManager telephoneCodesManager;

        public PersonalAreaDestinationsController(TelephoneCodesManager telephoneCodesManager, IHttpContextAccessor contextAccessor)
            : base(contextAccessor)
        {
            this.telephoneCodesManager = telephoneCodesManager;
        }

        [Route("PersonalArea/Service/Destinations")]
        [NotFound("EnableExternalDirections")]
        public IActionResult Index()
        {
            this.telephoneCodesManager.ReadCookies(this.Request, this.Response);
            // Index passes only the sort column; Tree and Table also pass the sort direction
            // through IsAsc.
            this.ViewBag.SortColName = telephoneCodesManager.SortColumnName;

            return View();
        }

        [Route("PersonalArea/Service/Destinations/SetSort")]
        [NotFound("EnableExternalDirections")]
        [HttpPost]
        public IActionResult SetSort(string colName)
        {
            this.telephoneCodesManager.ReadCookies(this.Request, this.Response);
            this.telephoneCodesManager.SetSort(this.Response, colName);

            return Json(new { success = true, colName = this.telephoneCodesManager.CurrentSortColumnName } );
        }

        [Route("PersonalArea/Service/Destinations/Tree")]
        [NotFound("EnableExternalDirections")]
        [HttpGet]
        public IActionResult Tree(int ProviderID)
        {
            this.telephoneCodesManager.ReadCookies(this.Request, this.Response);

            this.ViewBag.SortColName = telephoneCodesManager.SortColumnName;
            this.ViewBag.SortDir = telephoneCodesManager.IsAsc;
            // ProviderID binds from the request and is 0 when absent. For example, 0 gives a
            // non-provider view and 7 gives a provider view.
            this.ViewBag.IsProviderView = ProviderID > 0;

            // Tree calls Load with no arguments, so here ProviderID only affects the view flag.
            return PartialView("Tables/TreeTable", this.telephoneCodesManager.Load());
        }

        [Route("PersonalArea/Service/Destinations/Table/{Offset:int}/{Fetch:int}")]
        [NotFound("EnableExternalDirections")]
        [HttpGet]
        public IActionResult Table(int Offset, int Fetch, string Search, int ProviderID)
        {
            this.telephoneCodesManager.ReadCookies(this.Request, this.Response);

            this.ViewBag.SortColName = telephoneCodesManager.SortColumnName;
            this.ViewBag.SortDir = telephoneCodesManager.IsAsc;
            this.ViewBag.IsProviderView = ProviderID > 0;

            // Offset and Fetch come from the route, so Destinations/Table/20/10 yields Offset 20
            // and Fetch 10. Search and ProviderID bind from the request, and the manager combines
            // them with the current web culture into one query.
            string Query = telephoneCodesManager.BuildQuery(telephoneCodesManager.GetWebCulture(), Search, Offset, Fetch, ProviderID);
            List<TelephoneCodeInfo> list = telephoneCodesManager.Load(Query);
            return PartialView("Tables/NonTreeTable", list);
        }

        [Route("PersonalArea/Service/Destinations/GetRows/{Offset:int}/{Fetch:int}")]
        [NotFound("EnableExternalDirections")]
        [HttpPost]
        public IActionResult GetRows(int Offset, int Fetch, string Search, int ProviderID)
        {
            this.telephoneCodesManager.ReadCookies(this.Request, this.Response);
            this.ViewBag.IsProviderView = ProviderID > 0;

            string Query = telephoneCodesManager.BuildQuery(telephoneCodesManager.GetWebCulture(), Search, Offset, Fetch, ProviderID);

            // Builds the same query as Table but returns the rows as JSON, and puts no sort values
            // in ViewBag.
            return Json(new { success = true, rows = telephoneCodesManager.Load(Query) });
        }

        [Route("PersonalArea/Service/Destinations/Childs/{ID:int}")]
        [NotFound("EnableExternalDirections")]
        [HttpPost]
        public IActionResult GetChilds(int ID, int ProviderID)
        {
            // Loads the child rows of node ID without calling ReadCookies first. A node with no
            // children gives success false and an empty rows array.
            List<TelephoneCodeInfo> list = telephoneCodesManager.Load(ID, ProviderID);
            return Json(new { success = (list.Count > 0), rows = list });
        }
    }
}
