/*
 * Lets a signed-in subscriber list and download their own documents through SubscribersManager.
 * Load keeps only the user's documents marked visible to the subscriber, optionally filters them
 * by name, and renders them newest first. DownloadFile checks ownership and visibility before it
 * sends the file bytes.
 */
using Microsoft.AspNetCore.Mvc;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Helpers;
using QuataRo.Tariscope.WebAdministration.Managers.Nodes;
using System.IO;
using System.Linq;

namespace QuataRo.Tariscope.WebAdministration.Controllers.PersonalArea
{
    using QuataRo.Tariscope.WebAdministration.Controllers.Base;
    using Microsoft.AspNetCore.Http;

    public class PersonalAreaDocumentsController : BasePersonalAreaController
    {
        private readonly SubscribersManager subscribersManager;

        public PersonalAreaDocumentsController(SubscribersManager subscribersManager, IHttpContextAccessor contextAccessor)
            : base(contextAccessor)
        {
            this.subscribersManager = subscribersManager;
        }

        [Route("PersonalArea/PersonalData/Documents")]
        [NotFound("EnableDocuments")]
        public IActionResult Index()
        {
            return View();
        }

        [Route("PersonalArea/PersonalData/Documents/Load")]
        [HttpGet]
        [NotFound("EnableDocuments")]
        public IActionResult Load(string s)
        {
            this.ViewBag.Types = this.subscribersManager.GetFileTypes(false);

            var data = this.subscribersManager.GetDocuments(this.User.ID).Where(x => x.VisibleToAbonent == true);

            // A blank or whitespace s skips filtering. Otherwise the match is a case-insensitive
            // substring test, so s "Inv" matches "invoice.pdf".
            if (!string.IsNullOrWhiteSpace(s))
                data = data.Where(x => x.Name.ToLower().Contains(s.ToLower()));

            return PartialView("Table", data.OrderByDescending(x => x.CreateDate).ToList());
        }

        [Route("PersonalArea/PersonalData/Documents/Download/{ID:int}")]
        [HttpGet]
        [NotFound("EnableDocuments")]
        public FileResult DownloadFile(int ID)
        {
            var document = this.subscribersManager.GetDocument(ID);
            // Both this check and the visibility check return null, so a document of another user
            // or a hidden one sends no file content.
            if (document.AbonentID != User.ID)
                return null;

            if (!document.VisibleToAbonent)
                return null;

            var filePath = this.subscribersManager.DownloadDocument(ID, document.Name);
            byte[] fileBytes = System.IO.File.ReadAllBytes(filePath);
            // The file at the returned path is removed once its bytes are held in memory, so
            // nothing is left there after the response is built.
            if (System.IO.File.Exists(filePath))
                System.IO.File.Delete(filePath);

            LogHelper.WriteStatus(this.User, this, $"Downloaded the document: {ID}");
            return File(fileBytes, "application/octet-stream", document.Name);
        }
    }
}
