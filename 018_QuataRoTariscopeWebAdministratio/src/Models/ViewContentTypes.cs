/*
 * Enumerations for what a call source or destination refers to, and what kind of item a view's
 * content holds.
 */
namespace QuataRo.Tariscope.WebAdministration.TariscopeViews.Models
{
    public enum CallsSourceDestinationType
    {
        /// <summary>
        /// Auto is the zero value, so an unset field reads as Auto.
        /// </summary>
        Auto,
        NumberIP,
        ExternalNumber,
        Abonent,
        Group,
        Gateway,
        List,
    }

    public enum ViewContentType
    {
        Unknown,
        Pbx,
        Node,
        RecType,
        CallType,
        TerminateReason,
        Category,
        ServicePeriod,
        Direction,
    }
}
