/*
 * Empties a directory but keeps the directory itself. Files are deleted first, then each
 * subdirectory recursively. Any item that fails to delete is skipped silently, so the remaining
 * items are still attempted.
 */
using System.IO;

namespace QuataRo.Tariscope.WebAdministration.AI.Engine.Helpers
{
    public static class FileDeleter
    {
        public static void DeleteAllInside(string path)
        {
            // A missing directory throws from GetFiles, which sits outside the try blocks.
            DirectoryInfo info = new(path);
            foreach (FileInfo fileInfo in info.GetFiles())
            {
                try
                {
                    fileInfo.Delete();
                }
                catch
                {
                }
            }

            foreach (DirectoryInfo directoryInfo in info.GetDirectories())
            {
                try
                {
                    directoryInfo.Delete(true);
                }
                catch
                {
                }
            }
        }
    }
}
