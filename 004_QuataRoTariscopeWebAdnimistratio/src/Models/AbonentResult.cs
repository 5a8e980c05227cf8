namespace QuataRo.Tariscope.WebAdnimistration.CallBilling.Models
{
    /// <summary>
    /// get abonent and plan
    /// </summary>
    internal class AbonentResult
    {
        /// <summary>
        /// The From pair and the To pair each hold an abonent and that abonent's plan.
        /// </summary>
        internal int FromAbonentID;
        internal int FromAbonentPlanID;
        internal int ToAbonentID;
        internal int ToAbonentPlanID;
    }
}
