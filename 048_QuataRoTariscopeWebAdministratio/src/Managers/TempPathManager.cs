/*
 * Holds one process-wide folder for temporary files; ConfigureRootFolder sets it, creating the
 * directory if needed, and must run before the name helpers, which join it with a hyphen-free
 * GUID.
 */
using System;

namespace QuataRo.Tariscope.WebAdministration.Managers.Managers
{
    public static class TempPathManager
    {
        static string RootFolder;

        public static void ConfigureRootFolder(string Folder)
        {
            if (!System.IO.Directory.Exists(Folder)) System.IO.Directory.CreateDirectory(Folder);

            RootFolder = Folder;
        }

        public static string GetTempFileName()
        {
            return System.IO.Path.Combine(RootFolder, Guid.NewGuid().ToString().Replace("-", "") + ".tmp");
        }

        public static string GetTempFileName(string Extension)
        {
            // Every dot is removed: ".pdf" and "pdf" both give ".pdf", and "tar.gz" gives
            // ".targz".
            Extension = Extension.Replace(".", "");

            return System.IO.Path.Combine(RootFolder, Guid.NewGuid().ToString().Replace("-", "") + "." + Extension);
        }

        public static string GetTempPath()
        {
            return RootFolder;
        }
    }
}
