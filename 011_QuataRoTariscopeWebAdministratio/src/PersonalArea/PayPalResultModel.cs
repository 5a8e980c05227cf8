/*
 * Result of a PayPal step: a success flag, the PayPal Order and any Exception.
 */
using System;
using PayPalCheckoutSdk.Orders;

namespace QuataRo.Tariscope.WebAdministration.Models.PersonalArea
{
    public class PayPalResultModel
    {
        public bool IsSuccess { get; set; }
        public Order Order { get; set; }
        public Exception Exception { get; set; }
    }
}
