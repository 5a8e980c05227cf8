/*
 * Form models checked by data annotations: a new password with its confirmation, and a code paired
 * with a phone number.
 */
using System.ComponentModel.DataAnnotations;

namespace QuataRo.Tariscope.WebAdministration.Models
{
    public class SetPasswordViewModel
    {
        /// <summary>
        /// The length must be 6 to 100. In the message, {0} is the display name and {2} is the
        /// minimum length.
        /// </summary>
        [Required]
        [StringLength(100, ErrorMessage = "The {0} must be at least {2} characters long.", MinimumLength = 6)]
        [DataType(DataType.Password)]
        [Display(Name = "New password")]
        public string NewPassword { get; set; }

        /// <summary>
        /// This field is not marked Required, but Compare fails whenever it differs from
        /// NewPassword, including when it is left empty while NewPassword is set.
        /// </summary>
        [DataType(DataType.Password)]
        [Display(Name = "Confirm new password")]
        [Compare("NewPassword", ErrorMessage = "The new password and confirmation password do not match.")]
        public string ConfirmPassword { get; set; }
    }

    public class VerifyPhoneNumberViewModel
    {
        [Required]
        public string Code { get; set; }

        [Required]
        [Phone]
        [Display(Name = "Phone number")]
        public string PhoneNumber { get; set; }
    }
}
