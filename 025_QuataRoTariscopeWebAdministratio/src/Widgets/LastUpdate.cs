/*
 * Shows whether a newer release of the application is available, based on version data held by
 * VersionCheckerService. Update compares the service's LastVersion with its CurrentVersion. When
 * the latest is greater, it fills the download link and a display string. The widget has no
 * configuration and only reads that shared state.
 */
using QuataRo.Tariscope.WebAdministration.Dashboard.Base;
using QuataRo.Tariscope.WebAdministration.Dashboard.Configurations;
using QuataRo.Tariscope.WebAdministration.Dashboard.Extensions;
using QuataRo.Tariscope.WebAdministration.License.Models;
using QuataRo.Tariscope.WebAdministration.License.Services;
using System;
using System.Xml.Serialization;

namespace QuataRo.Tariscope.WebAdministration.Dashboard.Widgets
{
    public class LastUpdate : WidgetBase
    {
        public string NewVersion { get; set; }
        public string VersionUrl { get; set; }
        public bool HasNewVersion { get; set; }
        public LastUpdate() : this(-1) { }

        public LastUpdate(int ID)
        {
            this.ID = ID;
            Version = "0.0.2";
            Author = "QuataRo";
            Name = Resources.Resource.LastUpdateName;
            Title = Name;
            Description = Resources.Resource.LastUpdateDescription;
            IsStatic = false;
            IsRemovable = true;
            HasConfiguration = false;
            IsService = false;
            HasUpdateAnimation = true;
        }

        public override string GetUID()
        {
            return "{A4F0F98A-898A-4AC7-B5DF-B9E7D0397905}";
        }

        public override void Update()
        {
            // Only HasNewVersion is reset on each update; NewVersion and VersionUrl keep their old
            // text when the versions no longer differ.
            HasNewVersion = false;
            if (VersionCheckerService.LastVersion > VersionCheckerService.CurrentVersion)
            {
                HasNewVersion = true;
                VersionUrl = VersionCheckerService.LastVersion.DownloadLink;
                // The display string is the version followed by the release date in the current
                // culture's short date form, wrapped in parentheses.
                NewVersion = VersionCheckerService.LastVersion.Version + " (" + VersionCheckerService.LastVersion.ReleaseDate.ToShortDateString() + ")";
            }
        }
    }
}
