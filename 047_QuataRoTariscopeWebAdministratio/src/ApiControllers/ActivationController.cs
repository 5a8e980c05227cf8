/*
 * Serves license and activation endpoints under api/activation to authorized users who pass the
 * management-only filter, passing each call to the injected LicenseService. ActivationRequest asks
 * the service to send a request and returns a file path, which the client can pass back to rkkey
 * to download that file. UploadTempFile loads a key from an uploaded file, refreshes the service
 * cache and then reports validity.
 */
using System;
using System.Threading.Tasks;
using Microsoft.AspNetCore.Authorization;
using Microsoft.AspNetCore.Http;
using Microsoft.AspNetCore.Mvc;
using QuataRo.Tariscope.WebAdministration.Controllers.Base;
using QuataRo.Tariscope.WebAdministration.Filters;
using QuataRo.Tariscope.WebAdministration.Helpers;
using QuataRo.Tariscope.WebAdministration.License.Models;
using QuataRo.Tariscope.WebAdministration.License.Services;
using QuataRo.Tariscope.WebAdministration.Resources;

namespace QuataRo.Tariscope.WebAdministration.ApiControllers
{
    [ServiceFilter(typeof(ManagementOnlyFilter))]
    [Authorize]
    [Route("api/activation")]
    public class ActivationController : TariscopeController
    {
        private readonly LicenseService licenseService;

        public ActivationController(LicenseService licenseService)
        {
            this.licenseService = licenseService;
        }

        [HttpGet]
        [Route("keyinfo")]
        public async Task<TariscopeInfo> GetKeyInfo()
        {
            try
            {
                var data = await licenseService.GetInfoAsync();
                // Features arrives pipe-separated with empty pieces dropped, so "a||b|c" gives a,
                // b, c; with fewer than three entries the indexing throws, and the general catch
                // logs it and returns null.
                var features = data.Features.Split(new[] { "|" }, StringSplitOptions.RemoveEmptyEntries);
                // Replaces the raw pipe form with localized text before returning.
                data.Features = string.Format(Resource.KeyFeaturesX0X1X2, features[0], features[1], features[2]);
                return data;
            }
            catch (OperationCanceledException)
            {
                // A cancelled lookup returns null without being logged.
                return null;
            }
            catch(Exception ex)
            {
                Logger.Exception(ex);
                return null;
            }
        }

        [HttpGet]
        [Route("isvalid")]
        public async Task<bool> IsValidLicense()
        {
            var result = await licenseService.IsValid();
            return result;
        }

        [HttpGet]
        [Route("maxabonents")]
        public async Task<int> GetMaxAbonents()
        {
            var result = await licenseService.AbonentsAmount();
            return result;
        }

        [HttpPost]
        [Route("activationRequest")]
        public JsonResult ActivationRequest([FromBody] ActivationRequest request)
        {
            try
            {
                var isOk = licenseService.SendRequest(request);
                // A failure is only logged; the client still gets IsValid false and whatever
                // RKFilePath the result holds.
                if (!isOk.IsOK)
                {
                    LogHelper.WriteStatus(User, this, "Cannot send activation request.");
                }

                return Json(new {IsValid = isOk.IsOK, FilePath = isOk.RKFilePath});
            }
            catch (Exception ex)
            {
                LogHelper.WriteStatus(User, this, "Cannot send activation request. Message: " + ex.Message + ".");
                // Any exception takes the same shape as a failure, with an empty path.
                return Json(new { IsValid = false, FilePath = "" });
            }
        }

        [HttpGet]
        [Route("rkkey")]
        public FileResult DownloadLey(string file)
        {
            if (!string.IsNullOrWhiteSpace(file))
            {
                // Reads the whole file at the path given in the query into memory; a blank value
                // returns null instead.
                var fileBytes = System.IO.File.ReadAllBytes(file);
                LogHelper.WriteStatus(User, this, "Download rk key.");
                return File(fileBytes, "application/octet-stream", System.IO.Path.GetFileName(file));
            }

            return null;
        }
        
        [HttpPost]
        [Route("upload")]
        public async Task<bool> UploadTempFile(IFormFile uploadedFile)
        {
            bool isValid = false;
            try
            {
                if (uploadedFile != null)
                {
                    using (var stream = new System.IO.MemoryStream())
                    {
                        // The upload is buffered in memory because LoadExistingKey takes a byte
                        // array.
                        await uploadedFile.CopyToAsync(stream);
                        await licenseService.LoadExistingKey(stream.ToArray());
                        await licenseService.UpdateCache();
                        // LastCheck is a static stamp shared across requests; moving it 20 days
                        // back makes the last check appear old to LicenseFilter.
                        LicenseFilter.LastCheck = DateTime.Now.AddDays(-20);
                    }

                    isValid = await licenseService.IsValid();
                }
            }
            catch (Exception)
            {
                // isValid is set only by a successful IsValid call, so any exception yields false.
                return isValid;
            }
            return isValid;
        }
    }
}
