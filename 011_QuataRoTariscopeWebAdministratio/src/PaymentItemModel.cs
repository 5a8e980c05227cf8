using QuataRo.Tariscope.DAL;

using System;

namespace QuataRo.Tariscope.WebAdministration.Models;

/// <summary>
/// Provides with the interface for the payment
/// </summary>
public class PaymentItemModel
{

    /// <summary>
    /// ID is uniquily identifies the model item
    /// </summary>
    public string ID { get; set; }

    /// <summary>
    /// Current payment object
    /// </summary>
    public PaymentModel Payment { get; set; }

    /// <summary>
    /// Default constructor
    /// </summary>
    /// <param name="Payment">
    /// Apply payment
    /// </param>
    public PaymentItemModel(PaymentModel Payment)
    {
        // A new GUID is made for every instance, so two items wrapping the same payment still get
        // different IDs.
        this.Payment = Payment;
        ID = Guid.NewGuid().ToString();
    }
}
