/*
 * One browsed directory entry with its GUID, path, selection flag and lazily loaded children.
 */
using System.Collections.Generic;

namespace QuataRo.Tariscope.WebAdministration.LDAP.Models
{
    public class DirectoryEntryLowModel
    {
        public string Name { get; set; }
        public string GUID { get; set; }
        public string Path { get; set; }
        public int ID
        {
            // Absolute value of the GUID's string hash; string.GetHashCode is not guaranteed
            // stable across processes.
            get => this.GUID.GetHashCode() >= 0 ? this.GUID.GetHashCode() : -this.GUID.GetHashCode();
        }

        public List<DirectoryEntryLowModel> Children { get; set; }

        public bool Selected { get; set; }
    }
}
