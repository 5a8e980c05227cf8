/*
 * Three plain models: e-mail and password entry with confirmation, a service charge line, and a
 * work order performer with a string ID.
 */
using QuataRo.Tariscope.Common;

using System.ComponentModel.DataAnnotations;

namespace QuataRo.Tariscope.WebAdministration.Models
{
    public class WebCabinetModel
    {
        public string Email { get; set; }
        /// <summary>
        /// No attributes are applied here, so unlike SetPasswordViewModel, nothing in this model
        /// compares Password with ConfirmPassword.
        /// </summary>
        public string Password { get; set; }
        public string ConfirmPassword { get; set; }
    }

    public class WorkOrderChargeServiceScenario
    {
        public int ServiceID { get; set; }
        public decimal Cost { get; set; }
        public int Amount { get; set; }
        public string Description { get; set; }
    }

    public class WorkOrderPerformer
    {
        public string Id { get; set; }
        public string Name { get; set; }
        public string Email { get; set; }
    }
}
