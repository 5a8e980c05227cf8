/*
 * Holds one payment record passed to IScriptHost.AddPayment; AbonentId may be null, and
 * PaymentType defaults to Payment.NotSet, the enum's zero value.
 */
using System;

public class PaymentModel
{
    public int? AbonentId { get; set; }

    public string TariscopeAbonentName { get; set; }

    public DateTime PaymentDate { get; set; }

    public string AbonentFullName { get; set; }

    public string AbonentNumber { get; set; }

    public decimal Amount { get; set; }

    public string Description { get; set; }

    public string BankName { get; set; }

    public Payment PaymentType { get; set; }
}
