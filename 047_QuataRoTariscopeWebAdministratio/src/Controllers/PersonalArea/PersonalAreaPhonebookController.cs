/*
 * Serves the signed-in user's phonebook: a page, a partial table filtered by one search string,
 * and JSON endpoints to get, add, update and delete entries. Every action passes the current
 * user's ID to PhoneBookManager together with its own arguments. Each JSON reply carries
 * IsSuccess. Each action is marked with the NotFound attribute keyed on EnablePhonebook.
 */
using System;
using Microsoft.AspNetCore.Http;
using Microsoft.AspNetCore.Mvc;
using QuataRo.Tariscope.WebAdministration.Controllers.Base;
using QuataRo.Tariscope.WebAdministration.Helpers;
using QuataRo.Tariscope.WebAdministration.Managers.Managers.PersonalArea;
using QuataRo.Tariscope.WebAdministration.Models.PersonalArea;

#nullable enable
namespace QuataRo.Tariscope.WebAdministration.Controllers.PersonalArea
{
    public class PersonalAreaPhonebookController : BasePersonalAreaController
    {
        /// <summary>
        /// Does all phonebook storage work; every call from this controller also passes the current
        /// user's ID.
        /// </summary>
        private readonly PhoneBookManager phoneBookManager;

        public PersonalAreaPhonebookController(
          PhoneBookManager phoneBookManager,
          IHttpContextAccessor contextAccessor)
          : base(contextAccessor)
          => this.phoneBookManager = phoneBookManager;

        [Route("PersonalArea/Service/PhoneBook")]
        [Helpers.NotFound("EnablePhonebook")]
        public IActionResult Index() => (IActionResult)this.View();

        /// <summary>Load phones</summary>
        /// <param name="s">search number or name</param>
        [Route("PersonalArea/Service/PhoneBook/Load")]
        [Helpers.NotFound("EnablePhonebook")]
        [HttpGet]
        public new IActionResult Load(string? s) => (IActionResult)this.PartialView("Table", (object)this.phoneBookManager.LoadNumbers(this.User.ID, s, s));

        [Route("PersonalArea/Service/PhoneBook/Delete/{ID:int}")]
        [Helpers.NotFound("EnablePhonebook")]
        [HttpPost]
        public JsonResult DeleteNumber(int ID)
        {
            // The log entry is written before the delete runs, so it appears even when the delete
            // returns false.
            LogHelper.WriteStatus(this.User, (Controller)this, string.Format("Deleted the number (id: {0}) from phonebook", (object)ID));
            return this.Json((object)new
            {
                // IsSuccess is exactly the boolean returned by DeleteNumber.
                IsSuccess = this.phoneBookManager.DeleteNumber(this.User.ID, ID)
            });
        }

        [Route("PersonalArea/Service/PhoneBook/Get/{ID:int}")]
        [Helpers.NotFound("EnablePhonebook")]
        [HttpPost]
        public JsonResult Get(int ID)
        {
            // Get always answers IsSuccess true, whatever GetNumber returns.
            NumberNameModel number = this.phoneBookManager.GetNumber(this.User.ID, ID);
            return this.Json((object)new
            {
                IsSuccess = true,
                Data = number
            });
        }

        [Route("PersonalArea/Service/PhoneBook/Add")]
        [Helpers.NotFound("EnablePhonebook")]
        [HttpPost]
        public JsonResult Add(string Extension, string Name)
        {
            // A null or empty extension or name is rejected before logging or saving.
            // Whitespace-only values still pass.
            if (string.IsNullOrEmpty(Extension) || string.IsNullOrEmpty(Name))
                return this.Json((object)new
                {
                    IsSuccess = false
                });
            LogHelper.WriteStatus(this.User, (Controller)this, "Added the number (" + Extension + ") with name (" + Name + ") to phonebook");
            return this.Json((object)new
            {
                // The three-argument SaveName takes the user ID first, then extension and name;
                // Update calls a four-argument form that puts the entry ID first.
                IsSuccess = this.phoneBookManager.SaveName(this.User.ID, Extension, Name)
            });
        }

        [Route("PersonalArea/Service/PhoneBook/Update/{ID:int}")]
        [Helpers.NotFound("EnablePhonebook")]
        [HttpPost]
        public JsonResult Update(int ID, string Extension, string Name)
        {
            // Unlike Add, Update does no empty-value check and logs before saving, so the log line
            // appears even if saving fails.
            LogHelper.WriteStatus(this.User, (Controller)this, string.Format("Updated the number (id: {0}) in phonebook", (object)ID));
            return this.Json((object)new
            {
                // The argument order here is entry ID, then user ID; swapping them would target
                // the wrong record.
                IsSuccess = this.phoneBookManager.SaveName(ID, this.User.ID, Extension, Name)
            });
        }
    }
}
