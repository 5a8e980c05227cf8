/*
 * Shows the internal phone directory as department tables from AbonentsDirectoryManager. A
 * department ID of 0 means the root department. Search only runs a real search when ID is non-zero
 * and the search text is not blank. Otherwise it renders the same Table partial that Load would
 * give for that ID, so a search at ID 0 always shows the root table.
 */
using System;
using Microsoft.AspNetCore.Http;
using Microsoft.AspNetCore.Mvc;
using QuataRo.Tariscope.WebAdministration.Controllers.Base;
using QuataRo.Tariscope.WebAdministration.Helpers;
using QuataRo.Tariscope.WebAdministration.Managers.Managers.PersonalArea;

#nullable enable
namespace QuataRo.Tariscope.WebAdministration.Controllers.PersonalArea
{
    public class PersonalAreaPhonesController : BasePersonalAreaController
    {
        /// <summary>
        /// Supplies the root department, departments by ID and search results for the partial
        /// views.
        /// </summary>
        private readonly AbonentsDirectoryManager abonentsDirectoryManager;

        public PersonalAreaPhonesController(
          AbonentsDirectoryManager abonentsDirectoryManager,
          IHttpContextAccessor contextAccessor)
          : base(contextAccessor)
          => this.abonentsDirectoryManager = abonentsDirectoryManager;

        [Route("PersonalArea/Service/Phones")]
        [Helpers.NotFound("EnableInternalPhones")]
        public IActionResult Index() => (IActionResult)this.View();

        /// <param name="ID">department ID.</param>
        [Route("PersonalArea/Service/Phones/Load/{ID:int}")]
        [Helpers.NotFound("EnableInternalPhones")]
        public IActionResult Load(int ID = 0) => (IActionResult)this.PartialView("Table", (object)(ID == 0 ? this.abonentsDirectoryManager.GetRootDepartment() : this.abonentsDirectoryManager.GetDepartmentById(ID)));

        /// <param name="ID">department ID.</param>
        [Route("PersonalArea/Service/Phones/Search/{ID:int}")]
        [Helpers.NotFound("EnableInternalPhones")]
        public IActionResult Search(string Search, int ID = 0) => ID == 0 || string.IsNullOrWhiteSpace(Search) ? (IActionResult)this.PartialView("Table", (object)(ID == 0 ? this.abonentsDirectoryManager.GetRootDepartment() : this.abonentsDirectoryManager.GetDepartmentById(ID))) : (IActionResult)this.PartialView("Search", (object)this.abonentsDirectoryManager.Search(ID, Search));
    }
}
