/*
 * Returns machine-wide or per-user application folders, each built by combining a special folder
 * with a fixed subfolder name. Each call creates the folder when it does not exist, so callers can
 * write into the returned path at once.
 */
using System;
using System.IO;

namespace FlowCollector.Applets
{
    public class CollectorCommonPath
    {
        public static string GetCollectorCommonFolder()
        {
            string path = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "FlowCollector");
            if (!Directory.Exists(path))
            {
                Directory.CreateDirectory(path);
            }
            return path;
        }

        public static string GetQuataRoCommonFolder()
        {
            string path = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "QuataRo");
            if (!Directory.Exists(path))
            {
                Directory.CreateDirectory(path);
            }
            return path;
        }

        /// <summary>
        /// Unlike the other two methods, this one uses the current user's local application data
        /// rather than the machine-wide common folder.
        /// </summary>
        static public string GetCollectorLocalFolder()
        {
            string path = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "FlowCollector");
            if (!Directory.Exists(path))
            {
                Directory.CreateDirectory(path);
            }
            return path;
        }
    }
}
