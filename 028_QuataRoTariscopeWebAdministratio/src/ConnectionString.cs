/*
 * Stores one connection string in a fixed file under the temp directory so later calls can read it
 * back or delete it. Write replaces the file, Read returns an empty string when it is absent, and
 * Clean removes it.
 */
using System.IO;
using System.Text;

namespace QuataRo.Tariscope.WebAdministration
{
    public static class ConnectionString
    {
        public static void Write(string ConnectionString)
        {
            if (File.Exists(FilePath))
            {
                File.Delete(FilePath);
            }
            using StreamWriter writer = File.CreateText(FilePath);
            // File.CreateText writes UTF-8, which matches the encoding Read uses.
            writer.Write(ConnectionString);
        }

        public static string Read()
        {
            if (!File.Exists(FilePath))
            {
                // A missing file and a stored empty string both come back as empty.
                return string.Empty;
            }
            return File.ReadAllText(FilePath, Encoding.UTF8);
        }

        public static void Clean()
        {
            if (File.Exists(FilePath))
            {
                File.Delete(FilePath);
            }
        }

        private readonly static string FilePath = Path.Combine(Path.GetTempPath(), "tariscope_cs.tmp");
    }
}
