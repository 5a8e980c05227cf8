/*
 * Extends ServiceInBundle with a display name, a fee amount and two flags named for enabling the
 * From and To values.
 */
using System.ComponentModel.DataAnnotations;

using Microsoft.AspNetCore.Mvc.ModelBinding;

using QuataRo.Tariscope.DAL;

namespace QuataRo.Tariscope.WebAdministration.Models
{
    public class ServiceInBundleFullModel:ServiceInBundle
    {
        public string Name { get; set; }
        public decimal FeeAmount { get; set; }
        public bool FromEnabled { get; set; }
        public bool ToEnabled { get; set; }
    }
}
