/*
 * Names the payment providers selectable as PersonalAreaSettings.MainPaymentMethod.
 */
namespace QuataRo.Tariscope.WebAdministration.Settings.Enums
{
    public enum PaymentType
    {
        LiqPay,
        PayPal
    }
}
