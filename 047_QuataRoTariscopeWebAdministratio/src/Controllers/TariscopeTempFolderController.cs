/*
 * Lets admins inspect, change and empty the folder used for temporary files. The chosen folder is
 * stored in the settings table under the WebAdmin_TempFolder key and passed to TempPathManager.
 * Clean empties whatever folder TempPathManager currently reports. Get falls back to the system
 * temp path when no setting row exists.
 */
using Microsoft.AspNetCore.Authorization;
using Microsoft.AspNetCore.Mvc;
using QuataRo.Tariscope.WebAdministration.Controllers.Base;
using QuataRo.Tariscope.WebAdministration.Database;
using QuataRo.Tariscope.WebAdministration.Database.Context;
using QuataRo.Tariscope.WebAdministration.Filters;
using QuataRo.Tariscope.WebAdministration.Managers.Managers;
using System.IO;

namespace QuataRo.Tariscope.WebAdministration.Controllers
{
    /// <summary>
    /// The controller for temp folder as web page
    /// </summary>
    [TypeFilter(typeof(LicenseOverflowGlobal))]
    [Authorize(Roles = "admin")]
    public class TariscopeTempFolderController : BaseManagementController
    {
        private readonly TariscopeDatabaseContext tariscopeDatabaseContext;

        public TariscopeTempFolderController(TariscopeDatabaseContext tariscopeDatabaseContext)
        {
            this.tariscopeDatabaseContext = tariscopeDatabaseContext;
        }

        /// <summary>
        /// Clean the temp
        /// </summary>
        [Route("TempFolder/Clean")]
        [HttpPost]
        public IActionResult Clean()
        {
            DirectoryInfo temp_folder = new DirectoryInfo(TempPathManager.GetTempPath());

            // Each file is deleted on its own and any error is swallowed, so a locked file stays
            // behind while the reply still reports Success true.
            foreach (FileInfo file in temp_folder.GetFiles())
            {
                try { file.Delete(); } catch { }
            }

            foreach (DirectoryInfo folders in temp_folder.GetDirectories())
            {
                // Subfolders are deleted recursively with their contents, but the temp folder
                // itself is kept.
                try { folders.Delete(true); } catch { }
            }

            return Json(new
            {
                Success = true,
            });
        }

        /// <summary>
        /// Get folder
        /// </summary>
        [Route("TempFolder/Get")]
        [HttpPost]
        public IActionResult Get()
        {
            TariscopeDatabaseSettings path = tariscopeDatabaseContext.Settings.Find("WebAdmin_TempFolder");

            // Default is true only when the stored value equals the system temp path exactly,
            // because the string comparison is ordinal, so a different casing or trailing
            // separator counts as a custom folder.
            if (path != null)
                return Json(new
                {
                    Success = true,

                    Folder = path.Value,
                    Default = path.Value == Path.GetTempPath()
                });

            return Json(new
            {
                Success = true,

                Default = true,
                Folder = Path.GetTempPath()
            });
        }

        /// <summary>
        /// Set the new temp folder
        /// </summary>
        [Route("TempFolder/Set")]
        [HttpPost]
        public IActionResult Set(string Folder, bool Def)
        {
            // A blank folder forces the default, and the default then replaces any supplied
            // folder, so Def true always ignores Folder.
            if (string.IsNullOrWhiteSpace(Folder)) Def = true;

            if (Def) Folder = Path.GetTempPath();

            // The manager is reconfigured before the setting is saved, so it uses the new folder
            // even if the database save below throws.
            TempPathManager.ConfigureRootFolder(Folder);

            TariscopeDatabaseSettings setting = tariscopeDatabaseContext.Settings.Find("WebAdmin_TempFolder");

            // The first Set creates the settings row, and later calls overwrite its Value in
            // place.
            if (setting == null)
            {
                tariscopeDatabaseContext.Settings.Add(new TariscopeDatabaseSettings
                {
                    Key = "WebAdmin_TempFolder",
                    Description = "Folder to storage the temp files",
                    Value = Folder,
                });
                tariscopeDatabaseContext.SaveChanges();
            }
            else
            {
                setting.Value = Folder;
                tariscopeDatabaseContext.SaveChanges();
            }

            return Json(new
            {
                Success = true
            });
        }
    }
}
