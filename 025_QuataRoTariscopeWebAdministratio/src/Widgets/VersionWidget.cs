/*
 * Service widget showing the installed and latest available product versions, the license edition,
 * and the support and key expiry dates. SetupLicenseService must be called before Update, because
 * Update reads the stored License service to fetch license details. Version data comes from
 * VersionCheckerService, and every value is built as a formatted string for display.
 */
using System;
using QuataRo.Tariscope.WebAdministration.Dashboard.Base;
using QuataRo.Tariscope.WebAdministration.Dashboard.Configurations;
using QuataRo.Tariscope.WebAdministration.Dashboard.Resources;
using QuataRo.Tariscope.WebAdministration.License.Models;
using QuataRo.Tariscope.WebAdministration.License.Services;

namespace QuataRo.Tariscope.WebAdministration.Dashboard.Widgets
{
    public class VersionWidget : WidgetBase
    {
        public string InstalledVersion { get; set; }
        public string AvailableVersion { get; set; }
        public string SupportKeyDateStr { get; set; }
        public string AvailableKeyDateStr { get; set; }
        public string Redaction { get; set; }
        public bool IsSupportAvailable { get; set; }
        public VersionWidget() : this(-1)
        {
        }
        public VersionWidget(int ID)
        {
            this.ID = ID;
            Version = "0.0.2";
            Author = "QuataRo";
            Name = Resource.VersionWidgetName;
            Title = Name;
            Description = Resource.VersionWidgetDescription;
            IsStatic = false;
            IsRemovable = false;
            IsService = true;
            HasConfiguration = false;
            HasUpdateAnimation = true;
        }
        public override string GetUID()
        {
            return "{C7EAB4A4-6B75-4C6F-B07B-87984FCAB7EF}";
        }
        public override void Update()
        {
            var LicenseInfo = this.License.GetInfoAsync();
            // Wait blocks the calling thread until the asynchronous license request finishes, and
            // Result then gives the loaded info. A failed request surfaces as an exception from
            // Wait.
            LicenseInfo.Wait();
            InstalledVersion = $"{ VersionCheckerService.CurrentVersion.Version } ({ VersionCheckerService.CurrentVersion.ReleaseDate.ToShortDateString() })";
            AvailableVersion = $"{ VersionCheckerService.LastVersion.Version } ({ VersionCheckerService.LastVersion.ReleaseDate.ToShortDateString() })";
            SupportKeyDateStr = LicenseInfo.Result.SupportTo.ToShortDateString();
            // ToLower makes the comparison ignore case, so "PROVIDER" or "Provider" both give
            // "Provider"; any other edition key shows as "Enterprise".
            Redaction = LicenseInfo.Result.EditionKey.ToLower() == "provider" ? "Provider" : "Enterprise";
            IsSupportAvailable = LicenseInfo.Result.SupportTo > DateTime.Now;
            var AvailableDate = LicenseInfo.Result.ValidTo;
            // Dates on or before 1 January 1900, or on or after 1 January 3000, are shown as the
            // Unlimited resource text; any date in between is printed in the short date format.
            AvailableKeyDateStr = AvailableDate <= new DateTime(1900, 1, 1) || AvailableDate >= new DateTime(3000, 1, 1) ? Resource.Unlimited : AvailableDate.ToShortDateString();
        }

        /// <summary>
        /// Stores the license service that Update needs; Update relies on this call having been
        /// made first.
        /// </summary>
        public override void SetupLicenseService(LicenseService License)
        {
            this.License = License;
        }
    }
}
