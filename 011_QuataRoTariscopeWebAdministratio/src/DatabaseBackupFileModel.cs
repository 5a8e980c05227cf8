/*
 * Describes one file in a database backup set: its id, priority, path, file name and whether it is
 * included.
 */
namespace QuataRo.Tariscope.WebAdministration.Models
{
    public class DatabaseBackupFileModel
    {
        public int ID { get; set; }
        public int Priority { get; set; }
        public string Path { get; set; }
        public string File { get; set; }
        public bool Included { get; set; }
    }
}
