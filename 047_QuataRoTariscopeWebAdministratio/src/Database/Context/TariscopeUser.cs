/*
 * Identity user extended with a display name, an avatar and access-scope fields. The Allowed* and
 * DenyMenuItems values are stored as plain text, and the initializer sets them to "{}" for the
 * administrator.
 */
using Microsoft.AspNetCore.Identity;

namespace QuataRo.Tariscope.WebAdministration.Database.Context
{
    public class TariscopeUser: IdentityUser
    {
        public string Name { get; set; }

        public bool AllowAllDevices { get; set; }
        public bool AllowAllDepartments { get; set; }
        /// <summary>
        /// The initializer never sets this flag, so a newly created administrator gets the default
        /// false.
        /// </summary>
        public bool AllowAllNodes { get; set; }
        public string AvatarBase64 { get; set; }

        public string AllowedDepartments { get; set; }
        public string AllowedDevices { get; set; }
        public string AllowedNodes { get; set; }

        public string DenyMenuItems { get; set; }
    }
}
