/*
 * Carries the fields of a user edit form: identity, avatar, password change fields, one flag per
 * role, and permission maps keyed by menu item name or by device, department and node ID. The
 * extension methods answer whether one device or department ID is allowed by looking it up in
 * those maps.
 */
using System.Collections.Generic;

namespace QuataRo.Tariscope.WebAdministration.Models.Account
{
    public class EditUserModel
    {
        public string Id { get; set; }

        public string Name { get; set; }

        public string Mail { get; set; }

        public string AvatarBase64 { get; set; }

        public string NewPassword { get; set; }

        public string NewPasswordCompare { get; set; }

        public bool Role_Admin { get; set; }

        public bool Role_SimpleUser { get; set; }

        public bool Role_ComplicatedUser { get; set; }

        public bool Role_Employee { get; set; }

        public bool Role_Db_Admin { get; set; }

        public bool Role_Db_User { get; set; }

        public bool Role_Rp_User { get; set; }

        public bool Role_Is_User { get; set; }

        public bool Role_Ob_User { get; set; }

        public bool Role_Ds_User { get; set; }

        public bool Role_Ai_User { get; set; }

        public Dictionary<string, bool> DenyMenuItems { get; set; }

        public Dictionary<int, bool> AllowedDevices { get; set; }

        public Dictionary<int, bool> AllowedDepartments { get; set; }

        public Dictionary<int, bool> AllowedNodes { get; set; }

        public bool AllowAllDevices { get; set; }

        public bool AllowAllDepartments { get; set; }

        public bool AllowAllNodes { get; set; }

        public string OldPassword { get; set; }
    }

    public static class UserExtensions
    {
        /// <summary>
        /// A missing key counts as not allowed, and so does a key mapped to false. Example: with
        /// AllowedDevices {5: true, 7: false}, id 5 gives true, while 7 and 6 both give false.
        /// </summary>
        public static bool IsAllowDevice(this EditUserModel model, int id)
        {
            // A null model or a null map gives false instead of throwing.
            if (model == null || model.AllowedDevices == null)
                return false;
            return model.AllowedDevices.ContainsKey(id) && model.AllowedDevices[id];
        }

        /// <summary>
        /// Applies the same rule as IsAllowDevice, but to AllowedDepartments.
        /// </summary>
        public static bool IsAllowDepartment(this EditUserModel model, int id)
        {
            if (model == null || model.AllowedDepartments == null)
                return false;
            return model.AllowedDepartments.ContainsKey(id) && model.AllowedDepartments[id];
        }
    }
}
