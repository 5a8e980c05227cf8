/*
 * Form model for one phone number. Its attributes make it required, check it for phone format and
 * set its display label.
 */
using System.ComponentModel.DataAnnotations;

namespace QuataRo.Tariscope.WebAdministration.Models
{
    public class AddPhoneNumberViewModel
    {
        [Required]
        [Phone]
        [Display(Name = "Phone number")]
        public string PhoneNumber { get; set; }
    }
}
